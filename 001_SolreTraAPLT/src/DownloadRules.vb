''' <summary>
''' Decides, from the device actions in a DeviceLoadAction, whether an application download can
''' proceed and, if not, why. Both download checks take the first TransferBootCodeToDevice and first
''' TransferMainCodeToDevice action by matching Type against the enum name, then apply the same
''' rejection tests in the same order. As a result, CannotDownloadApplicationDetail returns "ok"
''' exactly when CanDownloadApplication returns True. IsOperationNeeded maps one action's Neccessity
''' text to a NeccessityType, defaulting to Unknown.
''' </summary>
Public Class DownloadRules

#Region "Properties"
#End Region

#Region "Constructors"
#End Region

#Region "Methods"

    Public Shared Function CanDownloadApplication(deviceLoadAction As DeviceLoadAction) As Boolean

        ' If Actions is Nothing, both lookups yield Nothing and the method returns False;
        ' deviceLoadAction itself must not be Nothing.
        Dim bootCodeAction As DeviceAction = deviceLoadAction.Actions?.DeviceAction.FirstOrDefault(Function(x) x.Type.Equals(OperationType.TransferBootCodeToDevice.ToString()))
        Dim mainCodeAction As DeviceAction = deviceLoadAction.Actions?.DeviceAction.FirstOrDefault(Function(y) y.Type.Equals(OperationType.TransferMainCodeToDevice.ToString()))

        If bootCodeAction Is Nothing OrElse mainCodeAction Is Nothing Then
            Return False
        End If

        ' Equals is case-sensitive, so only exact "Unfeasible" or "Unknown" text blocks the
        ' download; any other value, such as "Optional", passes.
        If bootCodeAction.Neccessity.Equals(NeccessityType.Unfeasible.ToString()) OrElse bootCodeAction.Neccessity.Equals(NeccessityType.Unknown.ToString()) Then
            Return False
        End If

        If mainCodeAction.Neccessity.Equals(NeccessityType.Unfeasible.ToString()) OrElse mainCodeAction.Neccessity.Equals(NeccessityType.Unknown.ToString()) Then
            Return False
        End If

        Return True
    End Function

    Public Shared Function CannotDownloadApplicationDetail(deviceLoadAction As DeviceLoadAction) As String

        Dim bootCodeAction As DeviceAction = deviceLoadAction.Actions?.DeviceAction.FirstOrDefault(Function(x) x.Type.Equals(OperationType.TransferBootCodeToDevice.ToString()))
        Dim mainCodeAction As DeviceAction = deviceLoadAction.Actions?.DeviceAction.FirstOrDefault(Function(y) y.Type.Equals(OperationType.TransferMainCodeToDevice.ToString()))

        If bootCodeAction Is Nothing OrElse mainCodeAction Is Nothing Then
            Return "unknown"
        End If

        ' Boot code is tested first, so when both actions are blocked the boot action's Details is
        ' returned.
        If bootCodeAction.Neccessity.Equals(NeccessityType.Unfeasible.ToString()) OrElse bootCodeAction.Neccessity.Equals(NeccessityType.Unknown.ToString()) Then
            Return bootCodeAction.Details
        End If

        If mainCodeAction.Neccessity.Equals(NeccessityType.Unfeasible.ToString()) OrElse mainCodeAction.Neccessity.Equals(NeccessityType.Unknown.ToString()) Then
            Return mainCodeAction.Details
        End If

        Return "ok"
    End Function

    Public Shared Function IsOperationNeeded(deviceLoadAction As DeviceLoadAction, operationType As OperationType) As NeccessityType

        Dim oNecessity As NeccessityType = NeccessityType.Unknown

        Try

            ' A Nothing deviceLoadAction makes the whole chain Nothing, leaving Unknown; a Nothing
            ' Actions throws and is caught below.
            Dim operationAction As DeviceAction = deviceLoadAction?.Actions.DeviceAction.FirstOrDefault(Function(y) y.Type.Equals(operationType.ToString()))

            If operationAction IsNot Nothing Then

                ' Case is ignored here: "REQUIRED" lowers to "required" and yields Required, while
                ' text such as "Unfeasible" matches no case and leaves Unknown.
                Select Case operationAction.Neccessity.ToLower
                    Case NeccessityType.Required.ToString.ToLower
                        oNecessity = NeccessityType.Required
                    Case NeccessityType.Recommended.ToString.ToLower
                        oNecessity = NeccessityType.Recommended
                    Case NeccessityType.Optional.ToString.ToLower
                        oNecessity = NeccessityType.Optional
                End Select

            End If

        Catch ex As Exception
            ' Any exception, including a Nothing Neccessity reaching ToLower, is passed to ErrHnd
            ' with the class and method names and ends as Unknown.
            oNecessity = NeccessityType.Unknown
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return oNecessity
    End Function

#End Region

End Class
