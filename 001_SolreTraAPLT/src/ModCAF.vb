' Builds and checks the CAF files used for download to controllers, using CAF_Explorer to load a
' CAF into an XML document, read or set property values addressed by object reference and numeric
' property ID, and save the result. In TransferToDevice mode, ModifyCAFFile loads the controller's
' CAF into memory and writes the controller's identity and network settings, then the device-list
' values for each mapped view column. It saves the edited copy to the per-controller temp path
' from GetTempCAFFilename and records that path as DownloadCAFFilename. In any other mode the
' original file is used unchanged. CheckModelsCompatibility reduces a CAF model name to a
' whitelisted prefix and matches it against the controller model. Each function catches its own
' exceptions, reports them through ErrHnd and returns a failure value instead of throwing.
Option Explicit On

Imports System.IO
Partial Friend Module ModCAF

    Private mcolStandardComponentNames As Dictionary(Of Integer, String)

    ''' <summary>
    ''' These defaults are public fields rather than constants, so other code in the assembly can
    ''' change them at run time.
    ''' </summary>
    Friend INPUT_FLOAT_DEFAULT_VALUE As String = "0.0"
    Friend INPUT_BOOL_DEFAULT_VALUE As String = "false"
    Friend INPUT_ENUM_STATETEXT_DEFAULT_SETID As Integer = 802
    Friend INPUT_ENUM_STATETEXT_DEFAULT_ENUMID As Integer = 647
    Friend INPUT_ENUM_DEFAULTVALUE_SETID As Integer = 647
    Friend INPUT_ENUM_DEFAULTVALUE_ENUMID As Integer = 0

    ''' <summary>
    ''' Returns the default string value of PropertyID on ObjectRef from the given CAF. It returns
    ''' an empty string when the filename is empty, PropertyID is zero or negative, the file is
    ''' missing, loading fails, or an exception is raised, so callers cannot tell "absent" from
    ''' "empty".
    ''' </summary>
    Friend Function GetCAFPropertyValue(ByVal CAFFilename As String, ByVal ObjectRef As String, ByVal PropertyID As Integer) As String

        Dim result As String = ""

        Try
            ' Uses non-short-circuit And, but both operands are cheap and neither can throw.
            ' PropertyID must be positive.
            If Not String.IsNullOrEmpty(CAFFilename) And (PropertyID > 0) Then
                If System.IO.File.Exists(CAFFilename) Then
                    Dim CAFExplorer As CAF_Explorer = New CAF_Explorer
                    If Not CAFExplorer Is Nothing Then
                        If CAFExplorer.LoadCAFIntoXMLDoc(CAFFilename) Then
                            result = CAFExplorer.GetObjectDefaultStringValue(ObjectRef, PropertyID)
                        End If
                        ' Only the reference is dropped; CAF_Explorer is not disposed here.
                        CAFExplorer = Nothing
                    End If
                End If
            End If
        Catch ex As Exception
            result = ""
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try

        GetCAFPropertyValue = result

    End Function

    ''' <summary>
    ''' Returns 0 when DownloadCAFFilename has been set. The default -99 remains when controllerInfo
    ''' is Nothing, no temp path can be built, the CAF fails to load, any property write returns
    ''' nonzero, or saving fails. -999 means an exception was caught. deviceList is updated as a
    ''' side effect, both with the two download flags and with invalid-object markers.
    ''' </summary>
    Friend Function ModifyCAFFile(ByRef controllerInfo As ClsControllerInfo, ByRef deviceList As Utils_DS.DeviceListRow, ByRef dgv As DataGridView) As Integer

        Dim result As Integer = -99

        Try
            Dim dTb As Utils_DS.DeviceCAFParamDataTable = Nothing
            Dim downloadEpsData As Byte() = Nothing

            If Not (controllerInfo Is Nothing) Then

                Dim CAFFile As String = controllerInfo.CAFFilename

                ' Only this mode produces an edited copy. Other modes point the download at the
                ' original CAF.
                If p_ToolMode = EnuToolMode.TransferToDevice Then

                    Dim TempCAFFile As String = GetTempCAFFilename(controllerInfo)

                    ' GetTempCAFFilename returns an empty string when the CAF is missing or the
                    ' bus type is neither BACnet IP nor MS/TP. In that case nothing is written and
                    ' the result stays -99.
                    If TempCAFFile.Length > 0 Then

                        ' The temp name is fixed per controller, so a file from an earlier run is
                        ' deleted first. A failed save then cannot leave an old file that looks
                        ' current.
                        If File.Exists(TempCAFFile) Then
                            Kill(TempCAFFile)
                        End If

                        Dim CAFExplorer As CAF_Explorer = New CAF_Explorer
                        If Not CAFExplorer Is Nothing Then
                            ' The original CAF is loaded and all edits happen in memory. Only the
                            ' save below writes to disk, and it writes to the temp path, so the
                            ' source file is never modified.
                            If CAFExplorer.LoadCAFIntoXMLDoc(CAFFile) Then
                                ' Each following step runs only while methodResult is 0. The first
                                ' nonzero return skips every later write and the save.
                                Dim methodResult As Integer = 0

                                If (p_ComunicationBusType = EnuComunicationBusType.BACnet_IP) Then
                                    ' The computer name is written only on BACnet IP. On other
                                    ' buses methodResult stays 0 here.
                                    methodResult = CAFExplorer.SetObjectDefaultValue("", "8-1", 32531, "string", controllerInfo.ComputerName, False) 'ComputerName
                                End If

                                If methodResult = 0 Then
                                    methodResult = CAFExplorer.SetObjectDefaultValue("", "8-1", 2390, "string", controllerInfo.DeviceName, False) 'Device Name
                                End If
                                If methodResult = 0 Then
                                    If Not (p_ComunicationBusType = EnuComunicationBusType.BACnet_IP) Then
                                        ' On non-IP buses the MAC address goes to object
                                        ' 8-1/307_1. A return of -1111 retries the write on
                                        ' 8-1/56_1. Any other nonzero result, or a failure of the
                                        ' retry, stops the chain.
                                        methodResult = CAFExplorer.SetObjectDefaultValue("", "8-1/307_1", 2858, "unsignedByte", controllerInfo.MacAddress.ToString, False)
                                        If methodResult = -1111 Then
                                            methodResult = CAFExplorer.SetObjectDefaultValue("", "8-1/56_1", 2858, "unsignedByte", controllerInfo.MacAddress.ToString, False)
                                        End If
                                    End If
                                End If
                                If methodResult = 0 Then
                                    methodResult = CAFExplorer.SetObjectDefaultValue("", "8-1/575_1", 2390, "string", controllerInfo.SystemName, False) 'System Name
                                End If
                                If methodResult = 0 Then
                                    ' MS/TP and any other bus keep controllerInfo.InstanceNumber.
                                    ' BACnet IP keeps it only when multicast download is enabled;
                                    ' otherwise it uses Orig_InstNumber.
                                    Dim InstanceNumber As UInt64 = controllerInfo.InstanceNumber
                                    Select Case p_ComunicationBusType
                                        Case EnuComunicationBusType.BACnet_MSTP
                                            'just keep the current instance number
                                        Case EnuComunicationBusType.BACnet_IP
                                            'save Original instance number if user don't want to use multicast download
                                            If pInitSettings.EnableMulticastDownload = False Then
                                                InstanceNumber = controllerInfo.Orig_InstNumber
                                            End If
                                    End Select
                                    methodResult = CAFExplorer.SetObjectDefaultValue("", "8-1", 75, "BACoid", InstanceNumber.ToString, True)   'Object-identifier
                                End If

                                If methodResult = 0 Then
                                    If p_ComunicationBusType = EnuComunicationBusType.BACnet_IP Then
                                        ' IIf returns Object, so ToString turns the Boolean choice
                                        ' into "1" or "0".
                                        methodResult = CAFExplorer.SetObjectDefaultValue("", "8-1", 1138, "boolean", IIf(controllerInfo.DHCPEnabled, "1", "0").ToString, False) 'DHCP Enabled
                                        If methodResult = 0 Then
                                            ' Address, mask and router are written only for a
                                            ' static configuration. With DHCP on, the values
                                            ' already in the CAF are left as they are.
                                            If controllerInfo.DHCPEnabled = False Then
                                                methodResult = CAFExplorer.SetObjectDefaultValue("", "8-1", 1135, "array", controllerInfo.IPAddress, False) 'Ip Address
                                                If methodResult = 0 Then methodResult = CAFExplorer.SetObjectDefaultValue("", "8-1", 1136, "array", controllerInfo.IPMask, False) 'Ip Mask
                                                If methodResult = 0 Then methodResult = CAFExplorer.SetObjectDefaultValue("", "8-1", 1137, "listof", controllerInfo.IPRouter, False) 'Ip Router
                                            End If
                                        End If
                                    End If
                                End If

                                If methodResult = 0 Then
                                    ' These two reads only copy values out of the CAF into the
                                    ' device-list row. A numeric text outside 0-255, or with a
                                    ' fraction, passes IsNumeric but makes Byte.Parse throw, which
                                    ' sends control to the Catch and returns -999. Non-numeric
                                    ' text leaves the row unchanged.
                                    Dim CurrVal As String = CAFExplorer.GetObjectPropertyInnerText("8-1", 4128)
                                    If IsNumeric(CurrVal) Then
                                        deviceList.ACSToDownload = Byte.Parse(CurrVal)
                                    End If
                                End If
                                If methodResult = 0 Then
                                    Dim CurrVal As String = CAFExplorer.GetObjectPropertyInnerText("8-1", 4129)
                                    If IsNumeric(CurrVal) Then
                                        deviceList.DMCToDownload = Byte.Parse(CurrVal)
                                    End If
                                End If

                                ' When a device view is active, each view-column row that maps to
                                ' an existing device-list column pushes that column's current
                                ' value into the CAF, at the object, property and data type named
                                ' by the row.
                                If p_DeviceViewType > 0 Then
                                    If Not p_dtViewColumn Is Nothing Then
                                        Dim devListColumnName As String = ""
                                        Dim tvcAttributeName As String = ""
                                        Dim tvcObjectRef As String = ""
                                        Dim tvcPropId As Integer = 0
                                        Dim tvcDataType As String = ""
                                        Dim devListPropValue As String = ""

                                        For Each view_column_Row As RefData_DS.tViewColumnRow In p_dtViewColumn.Rows

                                            ' After a write fails with a code other than -1111,
                                            ' the loop keeps iterating but does nothing, and the
                                            ' save is skipped.
                                            If methodResult = 0 Then
                                                devListColumnName = GetDTViewColumnName(view_column_Row)
                                                If Not String.IsNullOrEmpty(devListColumnName) Then
                                                    If deviceList.Table.Columns.Contains(devListColumnName) Then

                                                        tvcAttributeName = view_column_Row.AttributeName
                                                        tvcObjectRef = view_column_Row.ObjectReference
                                                        tvcPropId = view_column_Row.PropertyID
                                                        tvcDataType = view_column_Row.DataType

                                                        ' Empty values and the invalid-object marker are
                                                        ' never written, so columns flagged on an earlier
                                                        ' pass do not overwrite the CAF.
                                                        devListPropValue = GetStr(deviceList(devListColumnName), "", "")

                                                        ' The marker comparison ignores case because both
                                                        ' sides are uppercased.
                                                        If Not String.IsNullOrEmpty(devListPropValue) AndAlso
                                                            devListPropValue.ToUpper <> "<Invalid Obj>".ToUpper Then

                                                            ' ENUM and BOOLEAN values that convert to a negative
                                                            ' integer, such as the -97 code set below, are
                                                            ' skipped. methodResult then keeps its earlier 0, so
                                                            ' the -1111 branch below cannot fire for them.
                                                            If Not (tvcDataType = "ENUM" And GetInt(devListPropValue, 0, 0) < 0) Then
                                                                If Not (tvcDataType = "BOOLEAN" And GetInt(devListPropValue, 0, 0) < 0) Then
                                                                    methodResult = CAFExplorer.SetObjectDefaultValue(tvcAttributeName, tvcObjectRef, tvcPropId, tvcDataType, devListPropValue, False)
                                                                End If
                                                            End If

                                                            ' -1111 is treated as a missing object rather than a
                                                            ' hard failure. The cell is marked invalid and
                                                            ' methodResult is reset to 0, so later columns and
                                                            ' the save still run.
                                                            If methodResult = -1111 Then
                                                                If tvcDataType = "ENUM" OrElse tvcDataType = "BOOLEAN" Then
                                                                    ' For ENUM and BOOLEAN columns, the grid column gets
                                                                    ' a -97 entry labelled "<Invalid Obj>". The code -97
                                                                    ' is written to the row and column held in
                                                                    ' p_drDeviceList and p_DeviceListColumnName, not to
                                                                    ' deviceList at devListColumnName.
                                                                    CheckDummyErrorEnumInDatagridColumn(dgv, "_dgv" + devListColumnName, -97, "<Invalid Obj>")
                                                                    p_drDeviceList(p_DeviceListColumnName) = -97
                                                                Else
                                                                    ' Text-like columns store the marker string itself,
                                                                    ' which the empty/marker check above then skips on
                                                                    ' later passes.
                                                                    deviceList(devListColumnName) = "<Invalid Obj>"
                                                                End If

                                                                methodResult = 0
                                                            End If
                                                        End If
                                                    End If 'If deviceList.Table.Columns.Contains(devListColumnName) Then
                                                End If
                                            End If
                                        Next
                                    End If
                                End If

                                If methodResult = 0 Then
                                    ' DownloadCAFFilename changes only when the save succeeds. A
                                    ' failed save leaves result at -99 and the previous download
                                    ' filename in place.
                                    If CAFExplorer.SaveXMLDocIntoCAFFile(TempCAFFile) Then
                                        controllerInfo.DownloadCAFFilename = TempCAFFile
                                        result = 0
                                    End If
                                End If
                            End If
                        End If
                        CAFExplorer = Nothing
                    End If  'TempCAFFile.Length > 0
                Else
                    ' Outside TransferToDevice the download uses the original CAF path, even if it
                    ' is empty or missing. No check is made here.
                    controllerInfo.DownloadCAFFilename = controllerInfo.CAFFilename
                    result = 0
                End If

            End If

        Catch ex As Exception
            ' -999 separates an exception from the ordinary -99 failure.
            result = -999
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try

        ModifyCAFFile = result

    End Function

    ''' <summary>
    ''' Builds a compatibility key from the CAF model name and returns True only when the uppercased
    ''' controller model starts with that key. The key is the "MS-" mnemonic, the product line from
    ''' characters 4-6, and a type from characters 7-10 or 7-8. IOM models add a firmware digit at 9
    ''' and, for some firmware, a hardware digit at 10. For example, "MS-VMA1630-0" gives
    ''' "MS-VMA1630", which matches controller "ms-vma1630-1" after uppercasing. Any combination not
    ''' listed leaves the key empty and returns False. A Nothing argument throws on ToUpper and ends
    ''' in the Catch with False.
    ''' </summary>
    Friend Function CheckModelsCompatibility(ByVal ControllerInfo_ModelName As String, ByVal CAFDevice_ModelName As String) As Boolean

        Dim result As Boolean = False

        Try

            Dim CAFDevice_Mnemonic As String = ""    'ex: MS-
            Dim CAFDevice_ProdLine As String = ""
            Dim CAFDevice_Type As String = ""        'ex: 1611
            Dim CAFDevice_FW_Version As String = ""  'ex: 1
            Dim CAFDevice_HW_Version As String = ""  'ex: 1
            Dim CAF2CheckCompatible As String = ""

            ' Left returns the whole string when it is shorter than three characters. Such names
            ' fail the "MS-" test and give False.
            CAFDevice_Mnemonic = Left(CAFDevice_ModelName.ToUpper, 3)  'ex: MS-
            If CAFDevice_Mnemonic = "MS-" Then
                ' Mid returns an empty string when the start is past the end, so truncated names
                ' fall through every case without throwing.
                CAFDevice_ProdLine = Mid(CAFDevice_ModelName.ToUpper, 4, 3)

                'For compatibility check purposely, hardware model is defined by Mnemonic + ProductLine + ModelType
                'For example: MS-VAD1421-0
                Select Case CAFDevice_ProdLine
                    Case "FAC"
                        CAFDevice_Type = Mid(CAFDevice_ModelName.ToUpper, 7, 4)   '2611,2612,3611 for FAC
                        If CAFDevice_Type = "2611" OrElse
                            CAFDevice_Type = "2612" OrElse
                            CAFDevice_Type = "3611" Then
                            CAF2CheckCompatible = CAFDevice_Mnemonic + CAFDevice_ProdLine + CAFDevice_Type
                        End If

                    Case "FCU"
                        CAFDevice_Type = Mid(CAFDevice_ModelName.ToUpper, 7, 4)   '1611 for FCU
                        If CAFDevice_Type = "1611" Then
                            CAF2CheckCompatible = CAFDevice_Mnemonic + CAFDevice_ProdLine + CAFDevice_Type
                        End If

                    Case "FEC"
                        CAFDevice_Type = Mid(CAFDevice_ModelName.ToUpper, 7, 2)   '16,26 for FEC
                        If CAFDevice_Type = "16" _
                        OrElse CAFDevice_Type = "26" Then 'feb 2019 - Allow FEC26 (6" actuator)
                            CAF2CheckCompatible = CAFDevice_Mnemonic + CAFDevice_ProdLine + CAFDevice_Type
                        End If

                    Case "NCE", "NIE"
                        CAFDevice_Type = Mid(CAFDevice_ModelName.ToUpper, 7, 2)   'xx for NCE,NIE
                        If CAFDevice_Type = "25" Then
                            CAF2CheckCompatible = CAFDevice_Mnemonic + CAFDevice_ProdLine + CAFDevice_Type
                        End If

                    Case "VAV"
                        CAFDevice_Type = Mid(CAFDevice_ModelName.ToUpper, 7, 4)   '1611
                        If CAFDevice_Type = "1611" Then
                            CAF2CheckCompatible = CAFDevice_Mnemonic + CAFDevice_ProdLine + CAFDevice_Type
                        End If

                    Case "VMA"
                        CAFDevice_Type = Mid(CAFDevice_ModelName.ToUpper, 7, 4)   '1610,1615,1617,1620,1626,1628,1630,1632,1656,1826,1832
                        Select Case CAFDevice_Type
                            Case "1610", "1615", "1617", "1620", "1626", "1628", "1630", "1632", "1656", _
                                "1826", "1832"
                                CAF2CheckCompatible = CAFDevice_Mnemonic + CAFDevice_ProdLine + CAFDevice_Type
                        End Select

                    Case "IOM"    'New IOM model (newer controllers) give error in model check.
                        ' IOM keys carry the version digits too. "MS-IOM3731" gives type "37",
                        ' firmware "3" and hardware "1", producing the key "MS-IOM3731". Type 37
                        ' firmware 1 gives only "MS-IOM371", which ignores the hardware digit.
                        CAFDevice_Type = Mid(CAFDevice_ModelName.ToUpper, 7, 2)   '17,27,37,47
                        Select Case CAFDevice_Type
                            Case "17"
                                CAFDevice_FW_Version = Mid(CAFDevice_ModelName.ToUpper, 9, 1)    'x
                                If CAFDevice_FW_Version = "1" Then
                                    CAF2CheckCompatible = CAFDevice_Mnemonic + CAFDevice_ProdLine + CAFDevice_Type + CAFDevice_FW_Version
                                End If

                            Case "27"
                                CAFDevice_FW_Version = Mid(CAFDevice_ModelName.ToUpper, 9, 1)    'x
                                Select Case CAFDevice_FW_Version
                                    Case "1"
                                        CAF2CheckCompatible = CAFDevice_Mnemonic + CAFDevice_ProdLine + CAFDevice_Type + CAFDevice_FW_Version
                                    Case "2"
                                        CAFDevice_HW_Version = Mid(CAFDevice_ModelName.ToUpper, 10, 1)       'x
                                        If CAFDevice_HW_Version = "1" Then
                                            CAF2CheckCompatible = CAFDevice_Mnemonic + CAFDevice_ProdLine + CAFDevice_Type + CAFDevice_FW_Version + CAFDevice_HW_Version
                                        End If
                                End Select

                            Case "37"
                                CAFDevice_FW_Version = Mid(CAFDevice_ModelName.ToUpper, 9, 1)    'x
                                Select Case CAFDevice_FW_Version
                                    Case "1"     'FW1.00
                                        CAF2CheckCompatible = CAFDevice_Mnemonic + CAFDevice_ProdLine + CAFDevice_Type + CAFDevice_FW_Version
                                    Case "2"    'FW2.00
                                        CAFDevice_HW_Version = Mid(CAFDevice_ModelName.ToUpper, 10, 1)    'x
                                        If CAFDevice_HW_Version = "1" Then
                                            CAF2CheckCompatible = CAFDevice_Mnemonic + CAFDevice_ProdLine + CAFDevice_Type + CAFDevice_FW_Version + CAFDevice_HW_Version
                                        End If
                                    Case "3"    'FW3.00
                                        CAFDevice_HW_Version = Mid(CAFDevice_ModelName.ToUpper, 10, 1)    'x
                                        Select Case CAFDevice_HW_Version
                                            Case "1", "2"
                                                CAF2CheckCompatible = CAFDevice_Mnemonic + CAFDevice_ProdLine + CAFDevice_Type + CAFDevice_FW_Version + CAFDevice_HW_Version
                                        End Select
                                End Select

                            Case "47"
                                CAFDevice_FW_Version = Mid(CAFDevice_ModelName.ToUpper, 9, 1)    'x
                                If CAFDevice_FW_Version = "1" Then
                                    CAF2CheckCompatible = CAFDevice_Mnemonic + CAFDevice_ProdLine + CAFDevice_Type + CAFDevice_FW_Version
                                End If
                        End Select

                End Select
            End If

            If CAF2CheckCompatible.Length > 0 Then
                ' If the controller model is shorter than the key, Left returns it whole and the
                ' comparison fails, so a bare "MS-VMA" never matches "MS-VMA1630".
                If CAF2CheckCompatible = Left(ControllerInfo_ModelName.ToUpper, CAF2CheckCompatible.Length) Then
                    result = True
                End If
            End If

        Catch ex As Exception
            result = False
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try

        CheckModelsCompatibility = result

    End Function

    ''' <summary>
    ''' Builds the per-controller temp path under the user's app folder in Temp\Download, creating
    ''' the folder if needed. BACnet IP uses "IPController_" plus ControllerNumber. MS/TP uses
    ''' "MSTPController_" plus MacAddress; for example, MAC 12 gives
    ''' ...\Temp\Download\MSTPController_12.caf. Other bus types, a missing source CAF, or an
    ''' exception return an empty string.
    ''' </summary>
    Private Function GetTempCAFFilename(ByRef controllerInfo As ClsControllerInfo) As String

        Dim result As String = String.Empty

        Try

            If Not (controllerInfo Is Nothing) Then

                Dim CAFFile As String = controllerInfo.CAFFilename
                If Not String.IsNullOrEmpty(CAFFile) Then
                    ' The source CAF must exist even though it is not read here, so a bad CAF path
                    ' yields no temp name and stops ModifyCAFFile early.
                    If System.IO.File.Exists(CAFFile) Then
                        Dim TempDir As String = pGlobalInfo.CurrentUsersAppPath & "\Temp\Download"
                        If Not System.IO.Directory.Exists(TempDir) Then
                            System.IO.Directory.CreateDirectory(TempDir)
                        End If
                        ' The folder is checked again after CreateDirectory, so no name is
                        ' returned if it still does not exist.
                        If System.IO.Directory.Exists(TempDir) Then
                            Select Case p_ComunicationBusType
                                Case EnuComunicationBusType.BACnet_IP
                                    ' The same controller always maps to the same file, which is
                                    ' why ModifyCAFFile deletes it before each rebuild.
                                    result = TempDir + "\IPController_" + controllerInfo.ControllerNumber.ToString + ".caf"
                                Case EnuComunicationBusType.BACnet_MSTP
                                    result = TempDir + "\MSTPController_" + controllerInfo.MacAddress.ToString + ".caf"
                            End Select
                        End If
                    End If  'file exists
                End If
            End If

        Catch ex As Exception
            result = ""
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try

        GetTempCAFFilename = result

    End Function

End Module
