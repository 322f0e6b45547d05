Imports System.Reflection

Partial Module ModMain

    ''' <summary>
    ''' The direction of a controller transfer, as ClsControllerInfo.TransferType holds it.
    ''' </summary>
    Friend Enum EnuControllerTransferType As Byte
        Download = 0
        UpLoad = 1
    End Enum

    ''' <summary>
    ''' A load command for one controller (SubmitNewCommand, a list of one command).
    ''' </summary>
    Friend Function BuildLoadRequest(ByRef controllerInfo As ClsControllerInfo) As String
        Return BuildLoadRequestMulti(New List(Of ClsControllerInfo) From {controllerInfo})
    End Function

    ''' <summary>
    ''' One SubmitNewCommand request: its one parameter is the list of load commands, one per
    ''' controller. The parameters of each
    ''' command, in order: operation, MAC address, router MAC address, instance number, device
    ''' guid, product code, CAF file, target network number, PAN id, parameter file, enable logic,
    ''' device name.
    ''' </summary>
    Friend Function BuildLoadRequestMulti(ByVal controllersInfo As List(Of ClsControllerInfo)) As String
        Dim result As String = String.Empty
        Try
            Dim commands As New System.Text.StringBuilder
            commands.Append("<listof>")
            For Each info As ClsControllerInfo In controllersInfo
                commands.Append("<command id=""1""><parameters>")
                commands.Append(FormatCommandParameter(1, "<unsignedShort>" & CUShort(info.OperationType).ToString & "</unsignedShort>"))
                commands.Append(FormatCommandParameter(2, "<unsignedShort>" & info.MacAddress.ToString & "</unsignedShort>"))
                commands.Append(FormatCommandParameter(3, "<unsignedShort>" & info.RouterMacAddress.ToString & "</unsignedShort>"))
                commands.Append(FormatCommandParameter(4, "<unsignedLong>" & info.InstanceNumber.ToString & "</unsignedLong>"))
                commands.Append(FormatCommandParameter(5, "<string>" & System.Security.SecurityElement.Escape(info.DeviceIdentifier) & "</string>"))
                commands.Append(FormatCommandParameter(6, "<string>" & System.Security.SecurityElement.Escape(info.ModelName) & "</string>"))
                commands.Append(FormatCommandParameter(7, "<string>" & System.Security.SecurityElement.Escape(info.DownloadCAFFilename) & "</string>"))
                commands.Append(FormatCommandParameter(8, "<unsignedShort>" & info.FCBusNetNumber.ToString & "</unsignedShort>"))
                commands.Append(FormatCommandParameter(9, "<unsignedShort>" & info.PanId.ToString & "</unsignedShort>"))
                commands.Append(FormatCommandParameter(10, "<string></string>"))
                commands.Append(FormatCommandParameter(11, "<boolean>" & info.EnableLogicWhenActivated.ToString.ToLower & "</boolean>"))
                commands.Append(FormatCommandParameter(12, "<string>" & System.Security.SecurityElement.Escape(info.DeviceName) & "</string>"))
                commands.Append("</parameters></command>")
            Next
            commands.Append("</listof>")

            Dim sb As New System.Text.StringBuilder
            sb.Append("<?xml version=""1.0""?>")
            sb.Append("<Request>")
            sb.AppendFormat("<Function Id=""{0}"" Ref=""00000000-0000-0000-0000-000000000000"">", CUShort(SolreTra.Garvevex.DataAccess.FunctionId.SubmitNewCommand))
            sb.Append(commands.ToString)
            sb.Append("</Function>")
            sb.Append("</Request>")
            result = sb.ToString
        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try
        Return result
    End Function

End Module
