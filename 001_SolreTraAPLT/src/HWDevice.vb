''' <summary>
''' Wraps one hardware entry: its item and parent references, class and object numbers, a type tag,
''' and an untyped Details object holding the record for that type. The Get functions switch on
''' HWType and, for most tags, cast Details to the matching record class (HWDevice_Dev,
''' HWDevice_Displ, HWDevice_NetDev or HWDevice_Bus). HWType and the runtime type of Details must
''' therefore be set to agree before any Get function is called. A mismatch or a missing Details
''' raises inside that function's Try, is shown through ErrHnd, and the function then returns its
''' default instead of throwing.
''' </summary>
Public Class HWDevice
    Private mstrItemReference As String = ""                    ' 8-1/1234_0
    Private mstrParentItemReference As String = ""              ' 8-1/1234
    ''' <summary>
    ''' Both IDs start at -1 until assigned; nothing in this class derives them from ItemReference.
    ''' </summary>
    Private mintClassID As Integer = -1                         ' 1234
    Private mintObjectID As Integer = -1                        ' 0
    ''' <summary>
    ''' Type tag that decides how Details is cast. While it is Unknown, the address and model
    ''' functions return their defaults, and GetName and GetDescription report an error.
    ''' </summary>
    Private menuHWType As HWTypes = HWTypes.Unknown
    ''' <summary>
    ''' Holds the record for the tag in HWType; because it is typed as Object, nothing checks that
    ''' pairing until a Get function casts it.
    ''' </summary>
    Private mobjDetails As Object = Nothing
    Private intPrj_DeviceId As Integer = 0

    Public Enum HWTypes
        Unknown = 0
        Device = 1
        Bus = 2
        Display = 3
        NetDev = 4
    End Enum

    Public Property ItemReference() As String
        Get
            Return Me.mstrItemReference
        End Get
        Set(value As String)
            mstrItemReference = value
        End Set
    End Property

    Public Property ParentItemReference() As String
        Get
            Return Me.mstrParentItemReference
        End Get
        Set(value As String)
            mstrParentItemReference = value
        End Set
    End Property

    Public Property ClassID() As Integer
        Get
            Return Me.mintClassID
        End Get
        Set(value As Integer)
            mintClassID = value
        End Set
    End Property

    Public Property ObjectID() As Integer
        Get
            Return Me.mintObjectID
        End Get
        Set(value As Integer)
            mintObjectID = value
        End Set
    End Property

    Public Property HWType() As HWTypes
        Get
            Return Me.menuHWType
        End Get
        Set(value As HWTypes)
            menuHWType = value
        End Set
    End Property

    Public Property Details() As Object
        Get
            Return Me.mobjDetails
        End Get
        Set(value As Object)
            mobjDetails = value
        End Set
    End Property

    Public Property Prj_DeviceId() As Integer
        Get
            Return Me.intPrj_DeviceId
        End Get
        Set(value As Integer)
            intPrj_DeviceId = value
        End Set
    End Property

    Public Function GetModelnameId() As Definitions.DevModelNames
        ' Stays Unknown for Bus and Unknown tags and after any caught error.
        Dim retVal As Definitions.DevModelNames = Definitions.DevModelNames.Unknown

        Try
            ' Super lazy way :)
            Select Case Me.HWType
                Case HWTypes.Device
                    ' If Details is Nothing, the cast yields Nothing and the next line throws; the
                    ' Catch reports it and Unknown is returned.
                    Dim tmpDev As HWDevice_Dev = CType(Me.Details, HWDevice_Dev)
                    retVal = tmpDev.ModelNameID
                Case HWTypes.Display
                    ' Display entries get this fixed model without reading Details.
                    retVal = Definitions.DevModelNames.MS_DIS1710_0
                Case HWTypes.NetDev
                    Dim tmpDev As HWDevice_NetDev = CType(Me.Details, HWDevice_NetDev)
                    retVal = tmpDev.ModelNameID
                Case Else
                    ' Name is already set as default
            End Select

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
        End Try

        Return retVal
    End Function

    Public Function GetMACAddress() As Integer
        ' -1 remains the result for Bus and Unknown tags, which have no case here, and when a cast
        ' or member access fails.
        Dim retVal As Integer = -1

        Try
            Select Case menuHWType
                Case HWTypes.Device
                    retVal = CType(Me.mobjDetails, HWDevice_Dev).MACAddress
                Case HWTypes.Display
                    retVal = CType(Me.mobjDetails, HWDevice_Displ).MACAddress
                Case HWTypes.NetDev
                    retVal = CType(Me.mobjDetails, HWDevice_NetDev).MACAddress
            End Select

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
        End Try

        Return retVal
    End Function

    Public Function GetSABusAddress() As Integer
        Dim retVal As Integer = -1

        Try
            Select Case menuHWType
                Case HWTypes.Device
                    ' The test below reads the ItemReference of the Device record in Details, not
                    ' this wrapper's own ItemReference that IsMaster uses.
                    With CType(Me.mobjDetails, HWDevice_Dev)
                        If .ItemReference = "8-1" Then
                            ' Special case, the CPU will show up as 8-1/575_1 and 8-1/575_2 in the CCT
                            retVal = 0
                        Else
                            ' Example: a Device record with ItemReference "8-1/1234_0" and
                            ' MACAddress 5 gives 5, while one with "8-1" gives 0 whatever its
                            ' MACAddress.
                            retVal = .MACAddress
                        End If

                    End With
                Case HWTypes.Display
                    ' Display and NetDev give the same value as GetMACAddress; only the Device
                    ' record with reference "8-1" differs between the two functions.
                    retVal = CType(Me.mobjDetails, HWDevice_Displ).MACAddress
                Case HWTypes.NetDev
                    retVal = CType(Me.mobjDetails, HWDevice_NetDev).MACAddress
            End Select

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
        End Try

        Return retVal
    End Function

    Public Function GetName() As String
        ' Unlike the address functions, GetName and GetDescription also handle Bus records.
        Dim retVal As String = ""

        Try
            Select Case menuHWType
                Case HWTypes.Bus
                    retVal = CType(Me.mobjDetails, HWDevice_Bus).Name
                Case HWTypes.Device
                    retVal = CType(Me.mobjDetails, HWDevice_Dev).Name
                Case HWTypes.Display
                    retVal = CType(Me.mobjDetails, HWDevice_Displ).Name
                Case HWTypes.NetDev
                    retVal = CType(Me.mobjDetails, HWDevice_NetDev).Name
                Case Else
                    ' Thrown inside the Try, so it is caught a few lines down: the caller sees a
                    ' message box and gets an empty string, not an exception.
                    Throw New Exception("Don't know what to do for HW-Type '" & menuHWType.ToString & "'")
            End Select
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
        End Try

        Return retVal
    End Function

    Public Function GetDescription() As String
        Dim retVal As String = ""

        Try
            Select Case menuHWType
                Case HWTypes.Bus
                    retVal = CType(Me.mobjDetails, HWDevice_Bus).Description
                Case HWTypes.Device
                    retVal = CType(Me.mobjDetails, HWDevice_Dev).Description
                Case HWTypes.Display
                    retVal = CType(Me.mobjDetails, HWDevice_Displ).Description
                Case HWTypes.NetDev
                    retVal = CType(Me.mobjDetails, HWDevice_NetDev).Description
                Case Else
                    ' Same local throw-and-catch as in GetName, ending with an empty string.
                    Throw New Exception("Don't know what to do for HW-Type '" & menuHWType.ToString & "'")
            End Select
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message)
        End Try

        Return retVal
    End Function

    Public Function IsMaster() As Boolean
        ' Exact comparison of this wrapper's own reference, so a child such as "8-1/575_1" is not
        ' treated as master.
        Return mstrItemReference = "8-1"
    End Function


#Region "Local error handling"

    Private Sub ErrHnd(ByVal ClassReference As String, ByVal MethodName As String, ByVal ErrorMessage As String)
        ' Shows a modal critical message box naming the class, the method and the message. It does
        ' not rethrow, so each calling function carries on and returns its default once the box is
        ' closed.
        MsgBox("Error occured!" & vbCrLf &
        "Class: " & ClassReference & vbCrLf &
        "Method: " & MethodName & vbCrLf &
        "Error message: " & ErrorMessage, MsgBoxStyle.Critical)
    End Sub

#End Region

End Class
