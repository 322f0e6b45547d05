Imports System.ComponentModel
Imports System.Net
Imports System.Reflection
Imports System.Xml
Imports System.Xml.Serialization
Imports SolreTra.Garvevex.DataAccess.DataSourceAddressResolution
Imports SolreTra.Garvevex.DataAccess.UIBridge
Imports SolreTra.Tools.Garvevex.DataTypes
Imports SolreTra.Garvevex.DataAccess.Synchronization
Imports SolreTra.Garvevex.DataAccess.Synchronization.Common
Imports SolreTra.Tools.Garvevex.DeviceLoading
Imports SolreTra.Tools.Garvevex.DeviceLoading.TaskInfoBuilders
Imports SolreTra.Tools.Garvevex.DeviceMessaging
Imports SolreTra.Tools.Garvevex.Modeling.Control.CrossControllerModeling
Imports SolreTra.Tools.Garvevex.Modeling.Control.Extensions
Imports SolreTra.Garvevex.DataAccess
Imports System.Threading
Imports System.Security
Imports SolreTra.Tools.Useful

Module ModMain

    ''' <summary>
    ''' Chooses how a controller is addressed in the reference strings built below: BACnet_IP
    ''' addresses it by instance number ("i.&lt;n&gt;"), BACnet_MSTP by its MAC address. Discovery
    ''' filtering and SetMultiDowmloadingProp also branch on this value, so it must be set before
    ''' discovery or any per-controller request. The field holding it defaults to 0, which is
    ''' BACnet_MSTP.
    ''' </summary>
    Friend Enum EnuComunicationBusType As Byte
        BACnet_MSTP = 0 ' 0
        BACnet_IP ' 1
    End Enum

    ''' <summary>
    ''' Route used to reach the field bus. The module has connect routines for the Bluetooth, NxE
    ''' passthrough, BACnet router and direct Ethernet routes, which send 0, 1, 3 and 3 respectively
    ''' as the first parameter of their connect request.
    ''' </summary>
    Public Enum EnuComunicationMethod As Byte
        Bluetooth = 0    ' 0
        NxEPassThru    ' 1
        ZigBee    ' 2
        BACnetRouter    ' 3
        DirectEthernet    ' 4
    End Enum

    Friend Enum EnuComunicationType As Byte
        Bluetooth = 0    ' 0
        Ethernet    ' 1
        ZigBee    ' 2
        BACnetIP    ' 3
    End Enum

    ''' <summary>
    ''' Overall outcome of a download run, kept in p_DownloadResult, which starts at None (0).
    ''' </summary>
    Friend Enum EnuDownloadResult As Byte
        None = 0    ' 0
        Successful    ' 1
        Partially    ' 2
        Aborted    ' 3
    End Enum

    ''' <summary>
    ''' Byte codes for the kind of transfer, numbered in declaration order from None = 0 to
    ''' DownloadRadioCode = 6.
    ''' </summary>
    Public Enum EnuOperationType As Byte
        None = 0      ' 0
        UploadApplication    ' 1
        DownloadBootCode    ' 2
        DownloadMainCode    ' 3
        DownloadApplication    ' 4
        DownloadRemotePackage    ' 5
        DownloadRadioCode    ' 6
    End Enum

    Friend Enum EnuPathType As UShort
        AllUsersAppFolder = 0     ' This Is C:\ProgramData folder 
        CurrentUserAppPath        ' This Is C:\Users\<login name>\AppData\Roaming folder 
        ApplicationPath           ' This Is the APLT Application folder
    End Enum

    ''' <summary>
    ''' ReadAttribute is pinned to 3, so no member has the value 2, and the following members
    ''' continue from it: WriteAttribute = 4, OnlineCommand = 5. Any stored or compared numeric
    ''' value must allow for that gap. p_ToolActionType starts at Upload (0).
    ''' </summary>
    Friend Enum EnuToolActionType As Byte
        Upload = 0
        Download
        ReadAttribute = 3
        WriteAttribute
        OnlineCommand
    End Enum

    ''' <summary>
    ''' Tool modes numbered 0 to 3 in declaration order; p_ToolMode starts at ReadWriteAttribute
    ''' (1), not at the first member.
    ''' </summary>
    Friend Enum EnuToolMode As Byte
        TransferToDevice = 0
        ReadWriteAttribute
        TransferToComputer
        OnlineCommand
    End Enum

    ''' <summary>
    ''' Selects between the two download styles; pDownloadTransferMethod has no initializer, so it
    ''' starts at BackGroundTransfer (0).
    ''' </summary>
    Friend Enum EnuDownloadTransferMethod As Byte
        BackGroundTransfer = 0
        LegacyTransfer
    End Enum

    ''' <summary>
    ''' Package data for pobjControllerInfo, rebuilt by GetControllerPackageData. It is Nothing
    ''' after a failed or empty reply, so readers must check it before use.
    ''' </summary>
    Friend p_PackageData As FieldControllerPackage
    ''' <summary>
    ''' Load actions deserialized by GetDownloadActions. p_DeviceLoadAction below is its first entry
    ''' whose BusType is FCBus, or Nothing when there is none.
    ''' </summary>
    Friend p_DeviceLoadActions As DeviceLoadActions
    Friend p_DeviceLoadAction As DeviceLoadAction
    ''' <summary>
    ''' Filled by GetObjectIdentifier with the whole text content of the attribute 75 reply; a
    ''' failed read leaves the previous value in place.
    ''' </summary>
    Friend p_ObjectIdentifier As String
    Friend p_CAFObjSelector As FrmCAFObjSelector
    Friend p_ModelListIndex As Integer
    Friend p_ComunicationType As EnuComunicationType
    Friend p_ComunicationMethod As EnuComunicationMethod
    Friend p_ComunicationBusType As EnuComunicationBusType
    Friend pDownloadTransferMethod As EnuDownloadTransferMethod
    Friend pAppName As String = "APLT"
    Friend pError As New ClsError
    ''' <summary>
    ''' Module fields initialize in declaration order, so pGlobalInfo must stay declared before
    ''' pInitSettings, pobjDownloadLog and pRefData_Filename, which read it while being initialized.
    ''' Moving it below them would hand them Nothing, and the path concatenation would throw during
    ''' module start-up.
    ''' </summary>
    Friend pGlobalInfo As New ClsGlobalInfo
    Friend pInitSettings As New ClsInitSettings(pGlobalInfo)
    Friend pRefData_DS As New RefData_DS
    Friend pobjDownloadLog As New ClsDownloadLog(pGlobalInfo)
    ''' <summary>
    ''' Resolved once, when the module initializes, from the current user's application path; for a
    ''' path X it holds "X\RefData.xml". Later changes to pGlobalInfo do not update it.
    ''' </summary>
    Friend pRefData_Filename As String = pGlobalInfo.CurrentUsersAppPath & "\" & "RefData.xml"
    Friend pobjDownload As New ClsDownload
    Friend p_ConfigurationFile As String = ""
    Friend p_DebugMode As Boolean = False
    Friend p_Host As String = ""
    ''' <summary>
    ''' Default port value. BuildGetSupervisorListRequest, which receives a port argument, replaces
    ''' a port of 0 with 80.
    ''' </summary>
    Friend p_Port As UInt16 = 443
    Friend p_UserName As String = ""
    ''' <summary>
    ''' Holds the supervisor password as a SecureString; BuildGetSupervisorListRequest reads its
    ''' characters back through NetworkCredential and XML-escapes them into the request.
    ''' </summary>
    Friend p_Password As New SecureString
    Friend p_IsHTTP As Boolean = False
    ''' <summary>
    ''' COM port number and baud-rate enum code sent as parameters 2 and 3 of the Bluetooth connect
    ''' request. The baud value is an enum code passed through unchanged, not a rate in bits per
    ''' second.
    ''' </summary>
    Friend p_COMPort As UInt16 = 11
    Friend p_BaudRate_Enum As UInt16 = 4
    ''' <summary>
    ''' Last connection status code. CheckConnectionStatus sets it to 99 before polling and stops at
    ''' 1 or 0. SendDisconnectRequest sends a disconnect only while the code is 1 or 0, so an
    ''' exception during the first poll leaves 99 and suppresses the disconnect.
    ''' </summary>
    Friend p_ConnectionStatus As Integer = 0
    Friend pobjConnectionStatus As New ClsConnectionStatus

    ''' <summary>
    ''' Discovery state written by GetDiscoveredDeviceList. 1 means still running and keeps polling;
    ''' 0 and 2 end the loop with results. Negative values are local error codes that also keep
    ''' polling until the retry limit: -2001 no reply, -2002 device communication error, and -99 or
    ''' -999 from GetDiscoveryStatus.
    ''' </summary>
    Friend pdiscoveryStatus As Integer = 0
    Friend pdiscoveryStatusDescr As String = ""
    ''' <summary>
    ''' The single bridge that every request in this module goes through; InitializeBridge calls
    ''' Start on it with the parsed configuration lines.
    ''' </summary>
    Friend mobjBridge As New DataAccessBridge
    Friend p_Device_ClassID As Integer = 0
    Friend pobjCommandStatus As New ClsCommandStatus
    ''' <summary>
    ''' Status text for display, overwritten on each pass by the connection, discovery and
    ''' command-status polling loops.
    ''' </summary>
    Friend pstrStatusLabel As String = ""
    ''' <summary>
    ''' The controller that the package-data, download-actions and upload requests are built from.
    ''' These routines read it directly rather than taking a parameter.
    ''' </summary>
    Friend pobjControllerInfo As New ClsControllerInfo
    ''' <summary>
    ''' When this list is non-empty, DownloadOperation sends one multi-controller load request built
    ''' from it instead of a request for the controller passed in. SetMultiDowmloadingProp and
    ''' IsMultiDownloadingCompleted track per-entry progress flags in it.
    ''' </summary>
    Friend p_controllersInfo As New List(Of ClsControllerInfo)
    Friend p_CAFFilename As String = ""
    Friend p_CAFVersion As String = ""
    ''' <summary>
    ''' Accumulates devices across GetDiscoveredDeviceList calls. Results are appended, so
    ''' ClearDiscoveredDevicesList must run before a fresh discovery if old entries are not wanted.
    ''' </summary>
    Friend pallDiscoveredDevices As List(Of DiscoveredDeviceInfo) = New List(Of DiscoveredDeviceInfo)
    Friend p_SupervDeviceList As List(Of SupervisoryDeviceInfo) = New List(Of SupervisoryDeviceInfo)
    ''' <summary>
    ''' Status code from the last supervisor list parse: 0 after a list was read, otherwise the Code
    ''' attribute of a StatusResult reply.
    ''' </summary>
    Friend p_GetSupervisoryDeviceListStatus As Integer = 0
    Friend p_SupervDeviceReference As String = ""
    ''' <summary>
    ''' Trunks of the selected supervisor. GetTrunkList replaces the whole list and can leave it
    ''' Nothing when the reply cannot be parsed. p_TrunkNumber is the trunk sent in the NxE
    ''' passthrough connect request.
    ''' </summary>
    Friend p_TrunkList As New List(Of ClsTrunkInfo)
    Friend p_TrunkNumber As UInt16 = 0
    Friend p_ForceFormClose As Boolean = False
    Friend p_ConnectionParam As New ClsConnectionParam
    ''' <summary>
    ''' Instance number used by GetCommunicatonMode and GetModelName, which address the controller
    ''' by instance number whatever the bus type.
    ''' </summary>
    Friend p_InstanceNumber As ULong = 0
    Friend p_ACSversion As Byte = 0
    Friend p_DMCSversion As Byte = 0
    Friend p_ComputerName As String = ""
    ''' <summary>
    ''' Mode value that SetComunicationMode sends as the enum parameter of command 684;
    ''' p_GetCommModeReponse holds the enum text read back by GetCommunicatonMode.
    ''' </summary>
    Friend p_CommunicationMode As UInt16 = 0
    Friend p_GetCommModeReponse As String = ""
    Friend p_ControllerNumber As ULong = 0
    ''' <summary>
    ''' Set by GetDownloadActions, which resets it to False and the error text to "" at the start of
    ''' each call. Any failure along the way therefore leaves the application marked as not
    ''' downloadable. The error text is filled only when the download rules reject the action.
    ''' </summary>
    Friend p_CAF_is_valid_for_device As Boolean = False
    Friend p_CAF_is_valid_for_device_Error As String = ""
    Friend p_IsFirstTimeDiscovery As Boolean = False
    ''' <summary>
    ''' Device list row whose DownloadStatus column CheckCommandStatus updates on every poll; it
    ''' must be set before an upload or a status poll starts.
    ''' </summary>
    Friend p_drDeviceList As Utils_DS.DeviceListRow = Nothing
    Friend p_DeviceListColumnName As String = ""
    Friend p_DeviceListItem As Object = Nothing
    Friend p_DeviceViewType As Integer = 0
    Friend p_dtViewColumn As New RefData_DS.tViewColumnDataTable
    Friend p_drViewColumn As RefData_DS.tViewColumnRow = Nothing
    Friend p_DownloadResult As EnuDownloadResult = EnuDownloadResult.None
    Friend p_IsPlanning As Boolean = False
    Friend p_IsDownloading As Boolean = False
    Friend p_IsStopDownloading As Boolean = False
    Friend p_InstalledLicense As New Utils_DS.LicenseDataTable
    Friend p_ObjectInfo As New ClsObjectInfo
    Friend p_ProcessStep As Integer = 0
    Friend p_DeviceList As New Utils_DS.DeviceListDataTable
    Friend p_DeviceGroup As New Utils_DS.DeviceGroupDataTable
    Friend p_CurrentDeviceModelName As String = ""
    Friend Devices As New Dictionary(Of String, RemoteFieldDevice)
    Friend p_DownloadAttempt As Integer = 1
    Friend p_IsConnectedViaSABus As Boolean = False
    Friend p_DeviceConnectedViaSABus As MstpDevice = Nothing
    Friend p_IsValidatedControllerInfo As Boolean = False
    Friend p_UpdatedRows As New Dictionary(Of UInt32, Utils_DS.DeviceListRow)
    Friend p_DeviceModelList As List(Of String) = New List(Of String)
    Friend p_RecoverProcess As Boolean = False
    Friend p_ToolActionType As EnuToolActionType = EnuToolActionType.Upload
    Friend p_ToolMode As EnuToolMode = EnuToolMode.ReadWriteAttribute

    ''' <summary>
    ''' Central error sink. Most catches in the module pass it the reflected class name and the
    ''' method name of the failing routine. ShowMsg defaults to False, and no call in this module
    ''' passes True.
    ''' </summary>
    Friend Sub ErrHnd(ClassReference As String, MethodName As String, ErrorMsg As String, Optional ShowMsg As Boolean = False)

        pError.ErrorHandler(ClassReference, MethodName, ErrorMsg, ShowMsg)

    End Sub

    ''' <summary>
    ''' Returns the bridge's start result as an integer: a numeric reply such as "0" becomes 0, a
    ''' non-numeric reply leaves -99, and any exception yields -999. GetConfigParams reads the file
    ''' outside its own Try, so a missing or unreadable configuration file surfaces here as -999.
    ''' </summary>
    Friend Function InitializeBridge(filename As String) As Integer

        Dim res As Integer = -99
        Try

            ' Discovery status, its description and the status label are reset before the bridge
            ' starts, so no value from an earlier session remains visible.
            pdiscoveryStatus = 0
            pdiscoveryStatusDescr = ""
            pstrStatusLabel = "Initializing..."
            Dim result As String = mobjBridge.Start(GetConfigParams(filename))
            ' IsNumeric also accepts values such as "1.5" or "1e3". Integer.Parse then throws, and
            ' the catch turns the result into -999.
            If IsNumeric(result) Then res = Integer.Parse(result)

        Catch ex As Exception
            res = -999
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try

        Return res

    End Function

    ''' <summary>
    ''' Sends command 684 to switch the addressed controller's communication mode to
    ''' p_CommunicationMode. The reply is discarded, and a Nothing controller sends nothing.
    ''' </summary>
    Friend Sub SetComunicationMode(ByRef controllerInfo As ClsControllerInfo)
        Try

            If (Not controllerInfo Is Nothing) Then

                Dim strReference As String = ""

                ' Reference format shared by the per-controller requests:
                ' "/$MSTP:<flag>:<address>:8:4194303". For BACnet_IP the flag is 0 and the address
                ' is "i." plus the instance number, so instance 12345 gives
                ' "/$MSTP:0:i.12345:8:4194303". For BACnet_MSTP the flag is 1 and the address is
                ' the MAC, so MAC 5 gives "/$MSTP:1:5:8:4194303". The same Select is repeated in
                ' several routines below, so a format change must be made in each copy.
                Select Case p_ComunicationBusType
                    Case EnuComunicationBusType.BACnet_IP
                        strReference = "/$MSTP:" & "0" & ":" & "i." & controllerInfo.InstanceNumber.ToString & ":8:" & "4194303"

                    Case EnuComunicationBusType.BACnet_MSTP
                        strReference = "/$MSTP:" & "1" & ":" & controllerInfo.MacAddress.ToString & ":8:" & "4194303"

                End Select

                Dim result = mobjBridge.Request(BuildSwitchToN2BusRequest(strReference, p_CommunicationMode))

            End If

        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Sends the activate-pending-files command (userId 5651, no parameters) to the addressed
    ''' controller and stores the raw reply in objectInfo.Command_Response. If objectInfo is
    ''' Nothing, the assignment throws and the error goes to ErrHnd.
    ''' </summary>
    Friend Sub ActivatePendingFiles(ByRef controllerInfo As ClsControllerInfo, ByRef objectInfo As ClsObjectInfo)
        Try

            If (Not controllerInfo Is Nothing) Then

                Dim strReference As String = ""

                Select Case p_ComunicationBusType
                    Case EnuComunicationBusType.BACnet_IP
                        strReference = "/$MSTP:" & "0" & ":" & "i." & controllerInfo.InstanceNumber.ToString & ":8:" & "4194303"

                    Case EnuComunicationBusType.BACnet_MSTP
                        strReference = "/$MSTP:" & "1" & ":" & controllerInfo.MacAddress.ToString & ":8:" & "4194303"

                End Select

                objectInfo.Command_Response = mobjBridge.Request(BuildActivatePendingFilesRequest(strReference))

            End If

        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' The request is a generic attribute write: BuildWriteAttrRequest writes whichever property,
    ''' type and value objectInfo carries, and the reply is stored in objectInfo.Write_Response.
    ''' </summary>
    Friend Sub EnableDisableLogic(ByRef controllerInfo As ClsControllerInfo, ByRef objectInfo As ClsObjectInfo)
        Try

            If (Not controllerInfo Is Nothing) Then

                Dim strReference As String = ""

                Select Case p_ComunicationBusType
                    Case EnuComunicationBusType.BACnet_IP
                        strReference = "/$MSTP:" & "0" & ":" & "i." & controllerInfo.InstanceNumber.ToString & ":8:" & "4194303"

                    Case EnuComunicationBusType.BACnet_MSTP
                        strReference = "/$MSTP:" & "1" & ":" & controllerInfo.MacAddress.ToString & ":8:" & "4194303"

                End Select

                objectInfo.Write_Response = mobjBridge.Request(BuildWriteAttrRequest(strReference, objectInfo))

            End If

        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Reads attribute 4400 and copies the text of the reply's first matching enum element into
    ''' p_GetCommModeReponse. An empty reply leaves the previous value. A reply without that element
    ''' makes node.InnerText throw; the error goes to ErrHnd and the previous value also stays.
    ''' </summary>
    Friend Sub GetCommunicatonMode()
        Try

            Dim strReference As String = ""

            ' This routine uses the BACnet_IP form with p_InstanceNumber whatever the bus type, so
            ' p_InstanceNumber must be set even on an MS/TP bus.
            strReference = "/$MSTP:" & "0" & ":" & "i." & p_InstanceNumber.ToString & ":8:" & "4194303"

            Dim responseXML As String = mobjBridge.Request(BuildReadAttrRequest(strReference, "4400"))

            If Not String.IsNullOrEmpty(responseXML) Then

                Dim resXmlDoc As New XmlDocument() With {.XmlResolver = Nothing}
                resXmlDoc.LoadXml(responseXML)

                Dim node As XmlNode = resXmlDoc.SelectSingleNode("/Response/items/item/object/property/data/enum")

                p_GetCommModeReponse = node.InnerText

            End If

        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the string value of attribute 70 for the controller at p_InstanceNumber, or "" when
    ''' the reply lacks a string element. An empty reply makes LoadXml throw, which also ends in "".
    ''' </summary>
    Friend Function GetModelName() As String

        Dim modelName As String = ""

        Try

            Dim strReference As String = ""

            strReference = "/$MSTP:" & "0" & ":" & "i." & p_InstanceNumber.ToString & ":8:" & "4194303"

            Dim responseXML As String = mobjBridge.Request(BuildReadAttrRequest(strReference, "70"))

            Dim resXmlDoc As New XmlDocument() With {.XmlResolver = Nothing}
            resXmlDoc.LoadXml(responseXML)

            Dim node As XmlNode = resXmlDoc.SelectSingleNode("/Response/items/item/object/property/data/string")

            If Not node Is Nothing Then modelName = node.InnerText

        Catch ex As Exception
            modelName = ""
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try

        Return modelName

    End Function

    ''' <summary>
    ''' Reads attribute 6056 as an unsignedLong. A missing element gives 0, and so does any failure,
    ''' including a Nothing controllerInfo or a value that ULong.Parse rejects. Callers therefore
    ''' cannot tell a real 0 from an error.
    ''' </summary>
    Friend Function GetControllernumber(controllerInfo As ClsControllerInfo) As ULong

        Dim res As ULong = 0

        Try

            Dim strReference As String = ""

            Select Case p_ComunicationBusType
                Case EnuComunicationBusType.BACnet_IP
                    strReference = "/$MSTP:" & "0" & ":" & "i." & controllerInfo.InstanceNumber.ToString & ":8:" & "4194303"

                Case EnuComunicationBusType.BACnet_MSTP
                    strReference = "/$MSTP:" & "1" & ":" & controllerInfo.MacAddress.ToString & ":8:" & "4194303"

            End Select

            Dim responseXML As String = mobjBridge.Request(BuildReadAttrRequest(strReference, "6056"))

            Dim resXmlDoc As New XmlDocument()
            resXmlDoc.XmlResolver = Nothing
            resXmlDoc.LoadXml(responseXML)

            Dim node As XmlNode = resXmlDoc.SelectSingleNode("/Response/items/item/object/property/data/unsignedLong")

            If Not node Is Nothing Then res = ULong.Parse(node.InnerText)

        Catch ex As Exception
            res = 0
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try

        Return res

    End Function

    ''' <summary>
    ''' Same read pattern as GetControllernumber, for attribute 32589. On BACnet_IP the controller
    ''' is addressed by the instance number it already holds, so that number must be known
    ''' beforehand.
    ''' </summary>
    Friend Function GetInstanceNumber(ByRef controllerInfo As ClsControllerInfo) As ULong

        Dim res As ULong = 0

        Try

            Dim strReference As String = ""

            Select Case p_ComunicationBusType
                Case EnuComunicationBusType.BACnet_IP
                    strReference = "/$MSTP:" & "0" & ":" & "i." & controllerInfo.InstanceNumber.ToString & ":8:" & "4194303"

                Case EnuComunicationBusType.BACnet_MSTP
                    strReference = "/$MSTP:" & "1" & ":" & controllerInfo.MacAddress.ToString & ":8:" & "4194303"

            End Select

            Dim responseXML As String = mobjBridge.Request(BuildReadAttrRequest(strReference, "32589"))

            Dim resXmlDoc As New XmlDocument()
            resXmlDoc.XmlResolver = Nothing
            resXmlDoc.LoadXml(responseXML)

            Dim node As XmlNode = resXmlDoc.SelectSingleNode("/Response/items/item/object/property/data/unsignedLong")

            If Not node Is Nothing Then res = ULong.Parse(node.InnerText)

        Catch ex As Exception
            res = 0
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try

        Return res

    End Function

    ''' <summary>
    ''' Writes controllerInfo.InstanceNumber into the device when it differs from Orig_InstNumber,
    ''' addressing the device by Orig_InstNumber. For example, original 100 and new 200 send the
    ''' write of 200 to "/$MSTP:1:i.100:8:4194303". The reply is discarded.
    ''' </summary>
    Friend Sub SetInstanceNumber(ByRef controllerInfo As ClsControllerInfo)
        Try

            ' Nothing is written when either number is not positive or when both are equal. A
            ' Nothing controllerInfo throws here and is reported through ErrHnd.
            If controllerInfo.InstanceNumber <= 0 Or controllerInfo.Orig_InstNumber <= 0 Then Return
            If controllerInfo.InstanceNumber = controllerInfo.Orig_InstNumber Then Return

            Dim strReference As String = ""

            ' Unlike the read helpers above, both branches use flag 1 in the reference, including
            ' the BACnet_IP form.
            Select Case p_ComunicationBusType
                Case EnuComunicationBusType.BACnet_IP
                    strReference = "/$MSTP:" & "1" & ":" & "i." & controllerInfo.Orig_InstNumber.ToString & ":8:" & "4194303"

                Case EnuComunicationBusType.BACnet_MSTP
                    strReference = "/$MSTP:" & "1" & ":" & controllerInfo.MacAddress.ToString & ":8:" & "4194303"

            End Select

            Dim result = mobjBridge.Request(BuildWriteInstanceNumberRequest(strReference, controllerInfo.InstanceNumber))

        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sends the DHCP setting and, when DHCP is off, the static address, mask and router of
    ''' controllerInfo. In VB, Not binds tighter than And, so the guard returns only when DHCP is
    ''' off and at least one of the three addresses fails IsValidIPAddress. With DHCP on, no address
    ''' is checked.
    ''' </summary>
    Friend Sub SetDHCPEnabled(ByRef controllerInfo As ClsControllerInfo)

        Try

            If Not controllerInfo.DHCPEnabled And (Not IsValidIPAddress(controllerInfo.IPAddress) Or Not IsValidIPAddress(controllerInfo.IPMask) Or Not IsValidIPAddress(controllerInfo.IPRouter)) Then Return

            Dim strReference As String = ""

            Select Case p_ComunicationBusType
                Case EnuComunicationBusType.BACnet_IP
                    ' The BACnet_IP form addresses the device by Orig_InstNumber with flag 1, as
                    ' SetInstanceNumber does.
                    strReference = "/$MSTP:" & "1" & ":" & "i." & controllerInfo.Orig_InstNumber.ToString & ":8:" & "4194303"

                Case EnuComunicationBusType.BACnet_MSTP

            End Select

            Dim result = mobjBridge.Request(BuildDHCPEnabledRequest(strReference, controllerInfo.DHCPEnabled, controllerInfo.IPAddress, controllerInfo.IPMask, controllerInfo.IPRouter))

        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Reads attribute 75 and stores in p_ObjectIdentifier the concatenated text of the entire
    ''' reply document, not of one selected element.
    ''' </summary>
    Friend Sub GetObjectIdentifier(ByRef controllerInfo As ClsControllerInfo)
        Try

            Dim strReference As String = ""

            Select Case p_ComunicationBusType
                Case EnuComunicationBusType.BACnet_IP
                    strReference = "/$MSTP:" & "1" & ":" & "i." & controllerInfo.Orig_InstNumber.ToString & ":8:" & "4194303"

                Case EnuComunicationBusType.BACnet_MSTP
                    strReference = "/$MSTP:" & "1" & ":" & controllerInfo.MacAddress.ToString & ":8:" & "4194303"

            End Select

            Dim responseXML As String = mobjBridge.Request(BuildReadAttrRequest(strReference, "75"))

            Dim resXmlDoc As New XmlDocument()
            resXmlDoc.XmlResolver = Nothing
            resXmlDoc.LoadXml(responseXML)

            p_ObjectIdentifier = resXmlDoc.InnerText

        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens a Bluetooth link on p_COMPort with baud code p_BaudRate_Enum. A non-empty reply is
    ''' parsed into pobjConnectionStatus, and status code 1 or 2 hands over to
    ''' CheckConnectionStatus, which blocks until the link reports 1 or 0.
    ''' </summary>
    Friend Sub StartBluetoothConnection()
        Try

            Dim result As String
            result = mobjBridge.Request(BuildBlueToothConnectRequest(p_COMPort, p_BaudRate_Enum))

            If result.Length > 0 Then
                pobjConnectionStatus.ParseXML(result)
                If pobjConnectionStatus.ConnectionStatusCode = 1 Or pobjConnectionStatus.ConnectionStatusCode = 2 Then CheckConnectionStatus()
            End If

        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Polls GetConnectionStatus until code 1 or 0, copying each code and description into
    ''' p_ConnectionStatus and pstrStatusLabel. It sleeps 3 s after every reply other than 1, so a 0
    ''' still waits once before leaving, and codes 2, 2, 1 take two waits (about 6 s). There is no
    ''' retry limit: the loop continues as long as other codes come back, and it blocks the calling
    ''' thread throughout.
    ''' </summary>
    Friend Sub CheckConnectionStatus()
        Try

            Dim result As String = ""
            ' Starting at 99 guarantees at least one poll, because Do Until tests its condition
            ' before the first pass.
            p_ConnectionStatus = 99

            Do Until p_ConnectionStatus = 1

                result = mobjBridge.Request(BuildBlankCommandRequest(FunctionId.GetConnectionStatus))
                pobjConnectionStatus.ParseXML(result)
                p_ConnectionStatus = pobjConnectionStatus.ConnectionStatusCode
                pstrStatusLabel = pobjConnectionStatus.ConnectionStatusDescription
                If p_ConnectionStatus <> 1 Then Thread.Sleep(3000)
                If p_ConnectionStatus = 0 Then Exit Do

            Loop

        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Requests the supervisor list for p_SupervDeviceReference and replaces p_TrunkList with the
    ''' trunks parsed from it. Overload resolution picks the Private GetTrunkList(String) for the
    ''' inner call.
    ''' </summary>
    Friend Sub GetTrunkList()
        Try

            p_TrunkList = GetTrunkList(mobjBridge.Request(BuildGetSupervisorListNewRequest(p_SupervDeviceReference)))

        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Connects through the NxE passthrough to trunk p_TrunkNumber of the supervisor in
    ''' p_SupervDeviceReference. Only status code 1 starts polling here, whereas the Bluetooth,
    ''' router and Ethernet routines also poll on 2. An empty reply returns without touching
    ''' pobjConnectionStatus.
    ''' </summary>
    Friend Sub StartNxEPassthruConnection()
        Try

            Dim result As String
            result = mobjBridge.Request(BuildNxEPassthruConnectRequest(p_SupervDeviceReference, p_TrunkNumber))

            If String.IsNullOrEmpty(result) Then Return

            pobjConnectionStatus.ParseXML(result)
            If pobjConnectionStatus.ConnectionStatusCode = 1 Then CheckConnectionStatus()

        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Connects through a BACnet router using p_ConnectionParam. Status code 1 or 2 starts
    ''' CheckConnectionStatus, and an empty reply returns without parsing.
    ''' </summary>
    Friend Sub StartBACnetRouterConnection()
        Try

            Dim result As String
            result = mobjBridge.Request(BuildBACnetRouterConnectRequest(p_ConnectionParam))

            If String.IsNullOrEmpty(result) Then Return

            pobjConnectionStatus.ParseXML(result)
            If pobjConnectionStatus.ConnectionStatusCode = 2 Or pobjConnectionStatus.ConnectionStatusCode = 1 Then CheckConnectionStatus()

        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sends the same XML as StartBACnetRouterConnection, because BuildDirectEthernetConnectRequest
    ''' and BuildBACnetRouterConnectRequest build identical requests from p_ConnectionParam.
    ''' </summary>
    Friend Sub StartDirectEthernetConnection()
        Try

            Dim result As String
            result = mobjBridge.Request(BuildDirectEthernetConnectRequest(p_ConnectionParam))

            If String.IsNullOrEmpty(result) Then Return

            pobjConnectionStatus.ParseXML(result)
            If pobjConnectionStatus.ConnectionStatusCode = 2 Or pobjConnectionStatus.ConnectionStatusCode = 1 Then CheckConnectionStatus()

        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Only starts discovery; the reply is discarded, and results are collected later by
    ''' GetDiscoveredDeviceList polling.
    ''' </summary>
    Friend Sub StartDeviceDiscoveryRequest()
        Try

            Dim result As String
            result = mobjBridge.Request(BuildBlankCommandRequest(FunctionId.StartDeviceDiscovery))

        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try
    End Sub

    Friend Sub CancelDeviceDiscoveryRequest()
        Try

            Dim result As String
            result = mobjBridge.Request(BuildBlankCommandRequest(FunctionId.CancelDeviceDiscovery))

        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Polls the discovered-device list until discovery ends or 31 requests (retry 0 to 30) have
    ''' been made, then copies listable devices into pallDiscoveredDevices. It sleeps 5 s after
    ''' statuses below 2 and 1 s otherwise, so the worst case waits about 155 s on the calling
    ''' thread.
    ''' </summary>
    Friend Sub GetDiscoveredDeviceList()

        Try

            Dim retry As Integer = 0
            Dim getDiscDevListResp As String = String.Empty

            ' -1 forces the first pass. Negative statuses keep the loop going, so error replies
            ' are retried like a running discovery.
            pdiscoveryStatus = -1
            Do While (pdiscoveryStatus = 1 Or pdiscoveryStatus < 0) And retry <= 30
                ' Exceptions from the bridge are swallowed here, so the response from the previous
                ' pass is reused. On the first pass it stays empty and is treated as no reply
                ' (-2001).
                Try
                    getDiscDevListResp = mobjBridge.Request(BuildBlankCommandRequest(FunctionId.GetDiscoveredDeviceList))

                Catch ex As Exception

                End Try

                If String.IsNullOrEmpty(getDiscDevListResp) Then
                    pdiscoveryStatus = -2001 ' ERROR_NO_RESPONSE_MESSAGE
                    pdiscoveryStatusDescr = "ERROR_NO_RESPONSE_MESSAGE"
                Else
                    If InStr(getDiscDevListResp, "ERROR_COMMUNICATING_WITH_DEVICE", CompareMethod.Text) > 0 Then
                        pdiscoveryStatus = -2002 ' ERROR_COMMUNICATING_WITH_DEVICE
                        pdiscoveryStatusDescr = "ERROR_COMMUNICATING_WITH_DEVICE"
                    Else
                        pdiscoveryStatus = GetDiscoveryStatus(getDiscDevListResp)
                        ' The prefix counts down the remaining retries: retry 0 shows "(30) " and
                        ' retry 30 shows "(0) ".
                        pdiscoveryStatusDescr = "(" & (30 - retry).ToString & ") " & ClsEnum.GetDiscoveryStatusDescription(pdiscoveryStatus)
                    End If
                End If
                pstrStatusLabel = pdiscoveryStatusDescr

                If pdiscoveryStatus < 2 Then
                    Thread.Sleep(5000)
                Else
                    Thread.Sleep(1000)
                End If
                retry += 1
            Loop

            ' A status that turns 0 or 2 on the last attempt also leaves retry at 31, so that run
            ' is labelled as timed out even though the test below still takes its results.
            If retry > 30 Then
                pdiscoveryStatusDescr = "Discovery terminated (due to timeout)"
                pstrStatusLabel = pdiscoveryStatusDescr
            End If

            ' Results are taken when discovery reported 0 or 2, or when the retry limit ran out
            ' while the status was still non-negative. A negative final status shows the message
            ' box below instead.
            If pdiscoveryStatus = 2 Or pdiscoveryStatus = 0 Or (retry > 30 And pdiscoveryStatus >= 0) Then
                If Not String.IsNullOrEmpty(getDiscDevListResp) Then

                    Dim discoveredDevicesInfo As List(Of DiscoveredDeviceInfo) = GetDiscoveredDevices(getDiscDevListResp)

                    If Not discoveredDevicesInfo Is Nothing AndAlso discoveredDevicesInfo.Count > 0 Then
                        ' On BACnet_IP, devices need a listable model and a controller number
                        ' above 0. They are appended without a duplicate check, so repeated calls
                        ' can add the same device again.
                        If p_ComunicationBusType = EnuComunicationBusType.BACnet_IP Then
                            For Each devInfo As DiscoveredDeviceInfo In discoveredDevicesInfo
                                If IsListableDevice(devInfo.ModelName) AndAlso CULng(devInfo.ControllerNumber) > 0 Then
                                    pallDiscoveredDevices.Add(devInfo)
                                End If
                            Next
                        Else ' BACnet_MSTP
                            ' On BACnet_MSTP, devices need a listable model and a non-zero MAC. A
                            ' MAC already present in pallDiscoveredDevices is skipped, so a second
                            ' discovery that finds MAC 5 again adds nothing for it.
                            For Each deviceInfo As DiscoveredDeviceInfo In discoveredDevicesInfo
                                If IsListableDevice(deviceInfo.ModelName) AndAlso CULng(deviceInfo.MacAddress) > 0 Then
                                    If pallDiscoveredDevices.Any(Function(existingInfo) existingInfo.MacAddress = deviceInfo.MacAddress) Then
                                        ' already in the list
                                    Else
                                        pallDiscoveredDevices.Add(deviceInfo)
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If
            Else
                MsgBox("An unexpected error occurred during the discovering of the controllers." & vbNewLine & vbNewLine &
                       "Please, wait one minute and try again." & vbNewLine & vbNewLine &
                       "If the problem persist contact support.", MsgBoxStyle.Information, "Discovery")
            End If

        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Requests controller information and parses the reply into the same object with ParseXML.
    ''' BACnet_IP sends router MAC 255 (&amp;HFF) plus Orig_InstNumber. BACnet_MSTP sends the stored
    ''' RouterMacAddress and no instance number, because the optional argument defaults to 0 and the
    ''' builder then omits it.
    ''' </summary>
    Friend Sub GetControllerInfo(ByRef controllerInfo As ClsControllerInfo)

        Try

            If Not controllerInfo Is Nothing Then

                With controllerInfo
                    Dim result As String = ""
                    If p_ComunicationBusType = EnuComunicationBusType.BACnet_IP Then
                        result = mobjBridge.Request(BuildGetControllerInfoRequest(.MacAddress, &HFF, .Orig_InstNumber))
                    Else 'BACnet_MSTP
                        result = mobjBridge.Request(BuildGetControllerInfoRequest(.MacAddress, .RouterMacAddress))
                    End If
                    .ParseXML(result)
                End With

            End If

        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Fetches package data for the model and version pair of pobjControllerInfo. The old value is
    ''' dropped first, so a failed or empty reply leaves p_PackageData Nothing rather than stale.
    ''' </summary>
    Friend Sub GetControllerPackageData()
        Try

            If Not p_PackageData Is Nothing Then p_PackageData = Nothing
            Dim result As String = mobjBridge.Request(BuildGetControllerPackageDataRequest(pobjControllerInfo))
            If Not String.IsNullOrEmpty(result) Then p_PackageData = New FieldControllerPackage(result)

        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Asks the bridge for the load actions that apply to downloading the CAF file named in
    ''' pobjControllerInfo to that controller. It keeps them in p_DeviceLoadActions, picks the FCBus
    ''' action, and sets p_CAF_is_valid_for_device only when DownloadRules accepts that action.
    ''' </summary>
    Friend Sub GetDownloadActions()
        Try

            Dim strError As String = ""

            ' Both results are reset first, so every exit other than the final Else leaves the
            ' application marked as not downloadable.
            p_CAF_is_valid_for_device_Error = ""
            p_CAF_is_valid_for_device = False

            Dim result As String = mobjBridge.Request(BuildGetDownloadActionsRequest(pobjControllerInfo.DownloadCAFFilename, pobjControllerInfo.MacAddress, pobjControllerInfo.Orig_InstNumber))
            If Not String.IsNullOrEmpty(result) Then
                Dim resXmlDoc As New XmlDocument
                resXmlDoc.XmlResolver = Nothing
                Try
                    resXmlDoc.LoadXml(result)
                Catch ex As Exception
                    strError = "Error during the Deserialization of the response from function 'GetDownloadActions'. Received response = '" & result & "'"
                    ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, strError)
                End Try
                ' The actions are expected as the first child of the reply's first node. A child
                ' named "none" is only written to the console, and deserialization still runs on
                ' it. If LoadXml failed above, the document is empty and this line throws into the
                ' outer catch.
                If resXmlDoc.FirstChild.FirstChild.Name = "none" Then
                    System.Console.WriteLine("No load actions found:" & pobjControllerInfo.MacAddress.ToString & "/" & pobjControllerInfo.InstanceNumber.ToString)
                End If
                System.Console.WriteLine("Deserializing the download actions XML to DeviceLoadActions")
                Dim diXmlSerializer As New XmlSerializer(GetType(DeviceLoadActions))
                Try
                    ' XmlNodeReader lets XmlSerializer read the DeviceLoadActions element straight
                    ' from the loaded DOM without turning it back into text.
                    p_DeviceLoadActions = CType(diXmlSerializer.Deserialize(New XmlNodeReader(resXmlDoc.FirstChild.FirstChild)), DeviceLoadActions)
                Catch ex As Exception
                    p_DeviceLoadActions = Nothing
                    strError = "Error Deserializing the load action response: controller " & pobjControllerInfo.MacAddress.ToString & "/" & pobjControllerInfo.InstanceNumber.ToString & ", received response = '" & result & "'"
                    ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, strError)
                End Try
                ' NameOf(BusType.FCBus) yields the literal "FCBus", so BusType is compared with
                ' that member name. When deserialization failed, p_DeviceLoadActions is Nothing
                ' and this line throws into the outer catch, which keeps the flag False.
                p_DeviceLoadAction = p_DeviceLoadActions.LoadActions.DeviceLoadAction.FirstOrDefault(Function(x) x.BusType.Equals(NameOf(BusType.FCBus)))

                If Not DownloadRules.CanDownloadApplication(p_DeviceLoadAction) Then
                    p_CAF_is_valid_for_device_Error = DownloadRules.CannotDownloadApplicationDetail(p_DeviceLoadAction)
                    strError = "The application (CAF) cannot be downloaded to the device due to load action:" & pobjControllerInfo.MacAddress.ToString & "/" & pobjControllerInfo.InstanceNumber.ToString & " reason: " & p_CAF_is_valid_for_device_Error
                    ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, strError)
                Else
                    p_CAF_is_valid_for_device = True
                End If

            Else
                strError = "The function Id = 109 (GetDownloadAction) has returned a blank response"
                ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, strError)

            End If

        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Starts an upload of the application from pobjControllerInfo and ignores the immediate reply.
    ''' It then blocks in CheckCommandStatus until the command ends or the polling limit is reached.
    ''' The OperationType set here stays on the shared object for later requests.
    ''' </summary>
    Friend Sub UploadOperation()
        Try

            If Not pobjControllerInfo Is Nothing Then

                With pobjControllerInfo
                    .OperationType = OperationType.UploadApplication
                    Dim result As String = mobjBridge.Request(BuildLoadRequest(pobjControllerInfo))
                End With

                CheckCommandStatus()
            End If

        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Polls the command status every 2 s for at most 1800 polls, about an hour plus request time.
    ''' Each poll writes "&lt;message&gt;, &lt;progress&gt;%" to pstrStatusLabel and to
    ''' p_drDeviceList.DownloadStatus. States 7, 8 and 9 stop the loop; running out of polls labels
    ''' the command "Stuck".
    ''' </summary>
    Friend Sub CheckCommandStatus()
        Try

            Dim retries As Integer = 0
            Dim result As String = String.Empty
            Dim commandStatus As Integer = 0
            While commandStatus <> 7 And retries < 1800
                result = mobjBridge.Request(BuildGetCommandStatusRequest())
                pobjCommandStatus.ParseXML(result)
                commandStatus = pobjCommandStatus.CommandState
                pstrStatusLabel = pobjCommandStatus.StatusMessage & ", " & pobjCommandStatus.Progress.ToString & "%"
                ' The text is cut to 255 characters for the row's column; message "Loading" at 40
                ' gives "Loading, 40%". If p_drDeviceList is Nothing, this throws on the first
                ' pass, the catch reports it, and the final label below is never set.
                p_drDeviceList.DownloadStatus = Left(pobjCommandStatus.StatusMessage & ", " & pobjCommandStatus.Progress.ToString & "%", 255)

                If commandStatus = 7 Or commandStatus = 8 Or commandStatus = 9 Then Exit While

                System.Threading.Thread.Sleep(2000)
                retries += 1
            End While

            Select Case commandStatus
                Case 7 ' Completed Successfully
                    pstrStatusLabel = "Completed Successfully"

                Case 8 ' Failed
                    pstrStatusLabel = "Failed"

                Case 9 ' Aborted
                    pstrStatusLabel = "Aborted"

                Case Else
                    pstrStatusLabel = "Stuck"

            End Select

        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Starts a download and returns without polling, unlike UploadOperation. Nothing is sent when
    ''' controllerInfo is Nothing or has no DownloadCAFFilename. When p_controllersInfo has entries,
    ''' the multi-controller request is built from that list, and controllerInfo only serves for the
    ''' file name check.
    ''' </summary>
    Friend Sub DownloadOperation(ByRef controllerInfo As ClsControllerInfo)
        Try

            Dim result As String

            If Not controllerInfo Is Nothing Then
                If Not String.IsNullOrEmpty(controllerInfo.DownloadCAFFilename) Then
                    If p_controllersInfo.Count > 0 Then
                        result = mobjBridge.Request(BuildLoadRequestMulti(p_controllersInfo))
                    Else
                        result = mobjBridge.Request(BuildLoadRequest(controllerInfo))
                    End If
                End If
            End If

        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Closes the link only while p_ConnectionStatus is 1 or 0; any other code, such as a 99 left
    ''' by an interrupted poll, sends nothing. mobjBridge is created at declaration, so its Nothing
    ''' test matters only if the field is reassigned.
    ''' </summary>
    Friend Sub SendDisconnectRequest()
        Try

            If (Not mobjBridge Is Nothing) AndAlso (p_ConnectionStatus = 1 Or p_ConnectionStatus = 0) Then
                Dim result As String
                result = mobjBridge.Request(BuildDisconnectRequest())
            End If

        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Turns each "key=value" line into "key*value" for DataAccessBridge.Start; "Port=8080" becomes
    ''' "Port*8080". ReadAllLines sits outside the Try, so file errors reach the caller.
    ''' </summary>
    Private Function GetConfigParams(Filename As String) As String()

        ' Read the parameters from the configuration file.
        Dim data() As String = System.IO.File.ReadAllLines(Filename)
        Dim params As New List(Of String)(data.Count)

        Try

            ' Comment lines are recognised only when "#" is the first character. An indented
            ' "#..." line is treated as data and, if it has no "=", empties the whole result.
            For Each line In data
                ' Ignore Commentary and blank lines.
                If line.StartsWith("#") OrElse String.IsNullOrWhiteSpace(line) Then Continue For

                ' Split with a limit of 2 keeps any later "=" in the value, so "A=b=c" gives
                ' "A*b=c".
                Dim keyValue = line.Split({"="c}, 2)
                Dim key = keyValue(0)
                Dim value = keyValue(1)

                params.Add(key & "*" & value)
            Next
        Catch ex As Exception
            ' A line without "=" makes keyValue(1) throw, and clearing here turns one bad line
            ' into an empty parameter array rather than a partial one.
            params.Clear()
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try

        Return params.ToArray
    End Function

    ''' <summary>
    ''' Builds the Mode 1 request that lists supervisors at host:port with the given credentials,
    ''' turning a port of 0 into 80. Host and port are inserted as they are. User name and password
    ''' pass through SecurityElement.Escape, so characters such as &amp; and &lt; in them arrive as
    ''' XML entities.
    ''' </summary>
    Friend Function BuildGetSupervisorListRequest(host As String, port As UShort, username As String, pwd As SecureString, isHTTP As Boolean) As String
        Try

            If Not port > 0 Then port = 80
            Dim sb As New System.Text.StringBuilder
            sb.Append("<?xml version=""1.0""?>")
            sb.Append("<Request Mode=""1"" >")
            sb.AppendFormat("<Function Id=""{0}"" Ref=""00000000-0000-0000-0000-000000000000"">", CUShort(FunctionId.GetSupervisorList))
            sb.Append("<string xmlns:ns1=""http://www.w3.org/2001/XMLSchema-instance"">")
            sb.Append(host)
            sb.Append("</string>")
            sb.Append("<string xmlns:ns1=""http://www.w3.org/2001/XMLSchema-instance"">")
            sb.Append(port.ToString)
            sb.Append("</string>")
            sb.Append("<string xmlns:ns1=""http://www.w3.org/2001/XMLSchema-instance"">")
            sb.Append(SecurityElement.Escape(username))
            sb.Append("</string>")
            sb.Append("<string xmlns:ns1=""http://www.w3.org/2001/XMLSchema-instance"">")
            ' NetworkCredential is used only to read the SecureString back as a plain string for
            ' the request text.
            sb.Append(SecurityElement.Escape(New NetworkCredential("", pwd).Password))
            sb.Append("</string>")
            sb.Append("<boolean xmlns:ns1=""http://www.w3.org/2001/XMLSchema-instance"">")
            ' IIf returns Object, hence the ToString; the element gets lower-case "true" or
            ' "false".
            sb.Append(IIf(isHTTP, "true", "false").ToString)
            sb.Append("</boolean>")
            sb.Append("</Function>")
            sb.Append("</Request>")

            Return sb.ToString

        Catch ex As Exception
            BuildGetSupervisorListRequest = ""
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Wraps the supervisor reference in one string element under GetSupervisorListNew;
    ''' GetTrunkList parses the reply.
    ''' </summary>
    Private Function BuildGetSupervisorListNewRequest(reference As String) As String
        Try

            Dim sb As New System.Text.StringBuilder
            sb.Append("<?xml version=""1.0""?>")
            sb.Append("<Request>")

            sb.AppendFormat("<Function Id=""{0}"" Ref=""00000000-0000-0000-0000-000000000000"">", CUShort(FunctionId.GetSupervisorListNew))

            sb.Append("<string xmlns:ns1=""http://www.w3.org/2001/XMLSchema-instance"">")
            sb.Append(reference)
            sb.Append("</string>")

            sb.Append("</Function>")
            sb.Append("</Request>")

            Return sb.ToString

        Catch ex As Exception
            BuildGetSupervisorListNewRequest = ""
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Builds the NxE passthrough connect command as 11 positional parameters. Parameter 1 is the
    ''' enum value 1 (Bluetooth sends 0, router and Ethernet send 3), parameter 4 is the supervisor
    ''' reference and parameter 5 the trunk number. Parameters 8 to 11, which carry address, port
    ''' and network data in the router builder, are zero-filled here.
    ''' </summary>
    Private Function BuildNxEPassthruConnectRequest(supervisorReference As String, trunkNumber As UInt16) As String
        Try

            Dim sb As New System.Text.StringBuilder
            sb.Append("<?xml version=""1.0""?>")
            sb.Append("<Request>")

            ' In AppendFormat, "{{}}" is an escaped brace pair, so the output attribute is
            ' Ref="{}".
            sb.AppendFormat("<Function Id=""{0}"" Ref=""{{}}"">", CUShort(FunctionId.PrepareApplicationCommandFunctionality))
            sb.Append("<command id=""1"">")
            sb.Append("<parameters>")
            sb.Append(FormatCommandParameter(1, "<enum>" & CUShort(1).ToString & "</enum>"))
            sb.Append(FormatCommandParameter(2, "<unsignedShort>3</unsignedShort>"))
            sb.Append(FormatCommandParameter(3, "<enum>4</enum>"))
            sb.Append(FormatCommandParameter(4, "<string>" & supervisorReference & "</string>"))
            sb.Append(FormatCommandParameter(5, "<unsignedShort>" & trunkNumber.ToString & "</unsignedShort>"))
            sb.Append(FormatCommandParameter(6, "<unsignedShort>1</unsignedShort>"))
            sb.Append(FormatCommandParameter(7, "<unsignedShort>1</unsignedShort>"))
            sb.Append(FormatCommandParameter(8, "<array><unsignedByte>0</unsignedByte><unsignedByte>0</unsignedByte><unsignedByte>0</unsignedByte><unsignedByte>0</unsignedByte></array>"))
            sb.Append(FormatCommandParameter(9, "<unsignedShort>0</unsignedShort>"))
            sb.Append(FormatCommandParameter(10, "<unsignedShort>0</unsignedShort>"))
            sb.Append(FormatCommandParameter(11, "<array><unsignedByte>0</unsignedByte><unsignedByte>0</unsignedByte><unsignedByte>0</unsignedByte><unsignedByte>0</unsignedByte></array>"))
            sb.Append("</parameters>")
            sb.Append("</command>")
            sb.Append("</Function>")
            sb.Append("</Request>")

            Return sb.ToString

        Catch ex As Exception
            BuildNxEPassthruConnectRequest = ""
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the router connect command. Parameter 1 is 3, parameter 8 holds the four octets of
    ''' IPAddress, 9 the UDP port, 10 the network number, and 11 the four octets of
    ''' InterfaceAddress. It returns "" for a Nothing parameter object or on any exception.
    ''' </summary>
    Private Function BuildBACnetRouterConnectRequest(connectionParam As ClsConnectionParam) As String

        Dim result As String = ""
        Try

            If Not connectionParam Is Nothing Then
                ' Split on "." must give at least four parts; a value with only three parts makes
                ' ipAddress(3) throw, and the catch returns "". Parts are copied verbatim into the
                ' unsignedByte elements.
                Dim ipAddress() As String = Split(connectionParam.IPAddress, ".")
                Dim interfaceAddress() As String = Split(connectionParam.InterfaceAddress, ".")

                Dim sb As New System.Text.StringBuilder
                sb.Append("<?xml version=""1.0""?>")
                sb.Append("<Request>")

                sb.AppendFormat("<Function Id=""{0}"" Ref=""{{}}"">", CUShort(FunctionId.PrepareApplicationCommandFunctionality))
                sb.Append("<command id=""1"">")
                sb.Append("<parameters>")
                sb.Append(FormatCommandParameter(1, "<enum>" & CUShort(3).ToString & "</enum>"))
                sb.Append(FormatCommandParameter(2, "<unsignedShort>3</unsignedShort>"))
                sb.Append(FormatCommandParameter(3, "<enum>4</enum>"))
                sb.Append(FormatCommandParameter(4, "<string></string>"))
                sb.Append(FormatCommandParameter(5, "<unsignedShort>0</unsignedShort>"))
                sb.Append(FormatCommandParameter(6, "<unsignedShort>1</unsignedShort>"))
                sb.Append(FormatCommandParameter(7, "<unsignedShort>1</unsignedShort>"))
                sb.Append(FormatCommandParameter(8, "<array><unsignedByte>" & ipAddress(0) & "</unsignedByte><unsignedByte>" & ipAddress(1) & "</unsignedByte>" &
                                                 "<unsignedByte>" & ipAddress(2) & "</unsignedByte><unsignedByte>" & ipAddress(3) & "</unsignedByte></array>"))
                sb.Append(FormatCommandParameter(9, "<unsignedShort>" & connectionParam.UDPPort.ToString & "</unsignedShort>"))
                sb.Append(FormatCommandParameter(10, "<unsignedShort>" & connectionParam.NetworkNumber.ToString & "</unsignedShort>"))
                sb.Append(FormatCommandParameter(11, "<array><unsignedByte>" & interfaceAddress(0) & "</unsignedByte><unsignedByte>" & interfaceAddress(1) & "</unsignedByte>" &
                                                 "<unsignedByte>" & interfaceAddress(2) & "</unsignedByte><unsignedByte>" & interfaceAddress(3) & "</unsignedByte></array>"))
                sb.Append("</parameters>")
                sb.Append("</command>")
                sb.Append("</Function>")
                sb.Append("</Request>")

                result = sb.ToString

            End If

        Catch ex As Exception
            result = ""
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Produces the same request as BuildBACnetRouterConnectRequest parameter for parameter,
    ''' including the value 3 in parameter 1.
    ''' </summary>
    Private Function BuildDirectEthernetConnectRequest(connectionParam As ClsConnectionParam) As String

        Dim result As String = ""
        Try

            If Not connectionParam Is Nothing Then
                Dim ipAddress() As String = Split(connectionParam.IPAddress, ".")
                Dim interfaceAddress() As String = Split(connectionParam.InterfaceAddress, ".")

                Dim sb As New System.Text.StringBuilder
                sb.Append("<?xml version=""1.0""?>")
                sb.Append("<Request>")

                sb.AppendFormat("<Function Id=""{0}"" Ref=""{{}}"">", CUShort(FunctionId.PrepareApplicationCommandFunctionality))
                sb.Append("<command id=""1"">")
                sb.Append("<parameters>")
                sb.Append(FormatCommandParameter(1, "<enum>" & CUShort(3).ToString & "</enum>"))
                sb.Append(FormatCommandParameter(2, "<unsignedShort>3</unsignedShort>"))
                sb.Append(FormatCommandParameter(3, "<enum>4</enum>"))
                sb.Append(FormatCommandParameter(4, "<string></string>"))
                sb.Append(FormatCommandParameter(5, "<unsignedShort>0</unsignedShort>"))
                sb.Append(FormatCommandParameter(6, "<unsignedShort>1</unsignedShort>"))
                sb.Append(FormatCommandParameter(7, "<unsignedShort>1</unsignedShort>"))
                sb.Append(FormatCommandParameter(8, "<array><unsignedByte>" & ipAddress(0) & "</unsignedByte><unsignedByte>" & ipAddress(1) & "</unsignedByte>" &
                                                 "<unsignedByte>" & ipAddress(2) & "</unsignedByte><unsignedByte>" & ipAddress(3) & "</unsignedByte></array>"))
                sb.Append(FormatCommandParameter(9, "<unsignedShort>" & connectionParam.UDPPort.ToString & "</unsignedShort>"))
                sb.Append(FormatCommandParameter(10, "<unsignedShort>" & connectionParam.NetworkNumber.ToString & "</unsignedShort>"))
                sb.Append(FormatCommandParameter(11, "<array><unsignedByte>" & interfaceAddress(0) & "</unsignedByte><unsignedByte>" & interfaceAddress(1) & "</unsignedByte>" &
                                                 "<unsignedByte>" & interfaceAddress(2) & "</unsignedByte><unsignedByte>" & interfaceAddress(3) & "</unsignedByte></array>"))
                sb.Append("</parameters>")
                sb.Append("</command>")
                sb.Append("</Function>")
                sb.Append("</Request>")

                result = sb.ToString

            End If

        Catch ex As Exception
            result = ""
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Builds CommonOps command 684 with one enum parameter from set 1222 carrying mode, and puts
    ''' the controller reference in the Function's Ref attribute. The reference is concatenated into
    ''' the format string, so a "{" or "}" in it would make AppendFormat throw and the function
    ''' return "". The references built in this module contain neither.
    ''' </summary>
    Private Function BuildSwitchToN2BusRequest(reference As String, mode As UInt16) As String
        Try

            Dim sb As New System.Text.StringBuilder
            sb.Append("<?xml version=""1.0""?>")
            sb.Append("<Request>")

            sb.AppendFormat("<Function Id=""{0}"" Ref=""" & reference & """>", CUShort(FunctionId.CommonOps))
            sb.Append("<command id=""684"">")
            sb.Append("<parameters>")
            sb.Append(FormatCommandParameter(1, "<enum set=""1222"">" & mode.ToString & "</enum>"))

            sb.Append("</parameters>")
            sb.Append("</command>")
            sb.Append("</Function>")
            sb.Append("</Request>")

            Return sb.ToString

        Catch ex As Exception
            BuildSwitchToN2BusRequest = ""
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the CommonOps request with userId 5651 and an empty parameter list; the target is
    ''' named only by the Ref attribute.
    ''' </summary>
    Private Function BuildActivatePendingFilesRequest(reference As String) As String
        Try

            Dim sb As New System.Text.StringBuilder
            sb.Append("<?xml version=""1.0""?>")
            sb.Append("<Request>")

            sb.AppendFormat("<Function Id=""{0}"" Ref=""" & reference & """>", CUShort(FunctionId.CommonOps))
            sb.Append("<command userId=""5651"">")
            sb.Append("<parameters/>")
            sb.Append("</command>")
            sb.Append("</Function>")
            sb.Append("</Request>")

            Return sb.ToString

        Catch ex As Exception
            BuildActivatePendingFilesRequest = ""
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try
    End Function

    Private Function BuildEnableDisableLogicRequest(reference As String, value As String) As String
        Try

            Dim sb As New System.Text.StringBuilder
            sb.Append("<?xml version=""1.0""?>")
            sb.Append("<Request>")

            sb.AppendFormat("<Function Id=""{0}"" Ref=""" & reference & """>", CUShort(FunctionId.CommonOps))
            sb.Append("<command userId=""5651"">")
            sb.Append("<parameters/>")
            sb.Append("</command>")
            sb.Append("</Function>")
            sb.Append("</Request>")

            Return sb.ToString

        Catch ex As Exception
            BuildEnableDisableLogicRequest = ""
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the Bluetooth connect command. Parameter 1 is 0, parameter 2 the COM port number and
    ''' parameter 3 the baud-rate enum code. Parameter 5 is 1, where the router and Ethernet
    ''' builders send 0, and the address parameters are zero-filled.
    ''' </summary>
    Private Function BuildBlueToothConnectRequest(COMPort As UInt16, baudRate_Enum As UInt16) As String
        Try

            Dim sb As New System.Text.StringBuilder
            sb.Append("<?xml version=""1.0""?>")
            sb.Append("<Request>")

            sb.AppendFormat("<Function Id=""{0}"" Ref=""{{}}"">", CUShort(FunctionId.PrepareApplicationCommandFunctionality))
            sb.Append("<command id=""1"">")
            sb.Append("<parameters>")
            sb.Append(FormatCommandParameter(1, "<enum>" & CUShort(0).ToString & "</enum>"))
            sb.Append(FormatCommandParameter(2, "<unsignedShort>" & COMPort.ToString & "</unsignedShort>"))
            sb.Append(FormatCommandParameter(3, "<enum>" & baudRate_Enum.ToString() & "</enum>"))
            sb.Append(FormatCommandParameter(4, "<string></string>"))
            sb.Append(FormatCommandParameter(5, "<unsignedShort>1</unsignedShort>"))
            sb.Append(FormatCommandParameter(6, "<unsignedShort>1</unsignedShort>"))
            sb.Append(FormatCommandParameter(7, "<unsignedShort>1</unsignedShort>"))
            sb.Append(FormatCommandParameter(8, "<array><unsignedByte>0</unsignedByte><unsignedByte>0</unsignedByte><unsignedByte>0</unsignedByte><unsignedByte>0</unsignedByte></array>"))
            sb.Append(FormatCommandParameter(9, "<unsignedShort>0</unsignedShort>"))
            sb.Append(FormatCommandParameter(10, "<unsignedShort>0</unsignedShort>"))
            sb.Append(FormatCommandParameter(11, "<array><unsignedByte>0</unsignedByte><unsignedByte>0</unsignedByte><unsignedByte>0</unsignedByte><unsignedByte>0</unsignedByte></array>"))
            sb.Append("</parameters>")
            sb.Append("</command>")
            sb.Append("</Function>")
            sb.Append("</Request>")

            Return sb.ToString

        Catch ex As Exception
            BuildBlueToothConnectRequest = ""
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try
    End Function

    Private Function FormatCommandParameter(parameterId As Integer, innerXml As String) As String
        Dim sb As New System.Text.StringBuilder
        sb.AppendFormat("<parameter id=""{0}"" internalParm=""false"">", parameterId)
        sb.Append("<data>")
        ' AppendFormat with no arguments still parses the text as a format string. A "{" or "}"
        ' inside the fragment, for instance in a supervisor reference or a model name, throws
        ' FormatException to the calling builder.
        sb.AppendFormat(innerXml)
        sb.Append("</data>")
        sb.AppendFormat("</parameter>")
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Builds a parameterless request with XmlDocument, giving &lt;Request&gt;&lt;Function
    ''' Ref="{00000000-0000-0000-0000-000000000000}" Id="n" /&gt;&lt;/Request&gt;. Unlike the
    ''' StringBuilder builders, it has no XML declaration and its Ref carries braces. Any failure
    ''' returns "".
    ''' </summary>
    Friend Function BuildBlankCommandRequest(functionId As FunctionId) As String

        Dim result As String = ""
        Try

            Dim xmlDoc As New XmlDocument
            With xmlDoc
                Dim requestNode As XmlNode = .CreateNode(XmlNodeType.Element, "Request", "")
                With requestNode
                    Dim functionElem As XmlElement = xmlDoc.CreateElement("Function")
                    With functionElem
                        .SetAttribute("Ref", "{00000000-0000-0000-0000-000000000000}")
                        .SetAttribute("Id", CUShort(functionId).ToString)
                    End With
                    .AppendChild(functionElem)
                End With
                .AppendChild(requestNode)
            End With
            result = xmlDoc.OuterXml

        Catch ex As Exception
            result = ""
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Builds GetControllerInfo with the MAC and router MAC as unsignedShort elements and, only
    ''' when InstanceNumber is above 0, a third unsignedLong element. MAC 5, router 255 and instance
    ''' 0 give just two elements. There is no Try here, so exceptions reach GetControllerInfo's
    ''' catch.
    ''' </summary>
    Private Function BuildGetControllerInfoRequest(MAC_Address As UInt32, Router_MAC_Address As UInt32, Optional InstanceNumber As ULong = 0) As String

        Dim sb As New System.Text.StringBuilder
        sb.Append("<?xml version=""1.0""?>")
        sb.Append("<Request>")

        sb.AppendFormat("<Function Id=""{0}"" Ref=""00000000-0000-0000-0000-000000000000"">", CUShort(FunctionId.GetControllerInfo))
        sb.Append("<unsignedShort>" & MAC_Address.ToString & "</unsignedShort>")
        sb.Append("<unsignedShort>" & Router_MAC_Address.ToString & "</unsignedShort>")
        If InstanceNumber > 0 Then
            sb.Append("<unsignedLong>" & InstanceNumber.ToString & "</unsignedLong>")
        End If
        sb.Append("</Function>")
        sb.Append("</Request>")

        Return sb.ToString

    End Function

    ''' <summary>
    ''' Returns the integer in the enum element of the first parameter of a discovery reply. It
    ''' returns -99 when the reply contains the communication-error marker or lacks that element,
    ''' and -999 when the reply cannot be loaded or parsed. GetDiscoveredDeviceList handles the
    ''' marker before calling, so there -99 means the element was absent.
    ''' </summary>
    Private Function GetDiscoveryStatus(response As String) As Integer
        Dim res As Integer = -99
        Try

            If InStr(response, "ERROR_COMMUNICATING_WITH_DEVICE", CompareMethod.Text) = 0 Then
                Dim resXmlDoc As New XmlDocument
                resXmlDoc.XmlResolver = Nothing
                resXmlDoc.LoadXml(response)
                Dim node As XmlNode = resXmlDoc.SelectSingleNode("/Response/command/parameters/parameter[1]/data/enum")
                If Not node Is Nothing Then res = Integer.Parse(node.InnerText)
            End If

        Catch ex As Exception
            res = -999
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try
        Return res
    End Function

    ''' <summary>
    ''' Turns each device list in parameter 4 of a discovery reply into a DiscoveredDeviceInfo.
    ''' Child positions hold fixed fields: 0 device name, 1 system name, 2 MAC, 3 model id, 4
    ''' status, 8 display name, 9 object id, 10 controller number, 11 DHCP flag, 12 computer name,
    ''' and 13 the IP octets on BACnet_IP only. Any exception, such as a MAC outside 0 to 255 for
    ''' Byte.Parse, discards all devices and returns an empty list.
    ''' </summary>
    Private Function GetDiscoveredDevices(response As String) As List(Of DiscoveredDeviceInfo)
        Dim discoveredDevList As List(Of DiscoveredDeviceInfo) = Nothing
        Try

            Dim resXmlDoc As New XmlDocument With {.XmlResolver = Nothing}
            resXmlDoc.LoadXml(response)
            Dim nodes As XmlNodeList = resXmlDoc.SelectNodes("/Response/command/parameters/parameter[4]/data/list/listElement/list")
            If Not nodes Is Nothing Then
                discoveredDevList = New List(Of DiscoveredDeviceInfo)(nodes.Count)
                For Each node As XmlNode In nodes

                    Dim devModelID As UShort = ClsUtility.GetUShort(GetChildChildNodeInnerText(node, 3))
                    Dim bacnetOid As String = String.Empty
                    ' The object id is read with guards against a short device list. It joins the
                    ' id attribute and the text of child 9's first element, so id "8" and text
                    ' "100" give "8:100".
                    If node.HasChildNodes AndAlso node.ChildNodes.Count > 9 Then
                        If node.ChildNodes(9) IsNot Nothing AndAlso node.ChildNodes(9).HasChildNodes AndAlso node.ChildNodes(9).ChildNodes.Count > 0 Then
                            If node.ChildNodes(9).ChildNodes(0) IsNot Nothing AndAlso node.ChildNodes(9).ChildNodes(0).Attributes("id") IsNot Nothing Then
                                bacnetOid = node.ChildNodes(9).ChildNodes(0).Attributes("id").Value & ":" & node.ChildNodes(9).ChildNodes(0).InnerText
                            End If
                        End If
                    End If

                    ' Entries without an object id or with model id 255 are skipped.
                    If Not (String.IsNullOrEmpty(bacnetOid) Or devModelID = 255) Then
                        Dim deviceInfo As New DiscoveredDeviceInfo
                        With deviceInfo
                            .DeviceName = GetChildChildNodeInnerText(node, 0)
                            .SystemName = GetChildChildNodeInnerText(node, 1)
                            .MacAddress = Byte.Parse(GetChildChildNodeInnerText(node, 2))
                            .ModelEnum = devModelID
                            .ModelName = ClsEnum.GetDeviceModelName(devModelID)
                            .StatusEnum = ClsUtility.GetUShort(GetChildChildNodeInnerText(node, 4))
                            .StatusDescription = ClsEnum.GetJALBERIOSystemStatusDescription(CInt(.StatusEnum))
                            .DisplayName = GetChildChildNodeInnerText(node, 8)
                            .DeviceBACoid = bacnetOid
                            .Instancenumber = ClsUtility.GetULong(GetChildChildNodeInnerText(node, 9))
                            .ControllerNumber = ClsUtility.GetUShort(GetChildChildNodeInnerText(node, 10))
                            .DHCPenabled = ClsUtility.GetBln(GetChildChildNodeInnerText(node, 11))
                            .ComputerName = GetChildChildNodeInnerText(node, 12)

                            ' The four octets are the children of the first child of position 13,
                            ' joined with dots; MS/TP entries leave IPAddress untouched.
                            If p_ComunicationBusType = EnuComunicationBusType.BACnet_IP Then
                                .IPAddress = GetChildChildNodeInnerText(GetChildNode(node, 13).FirstChild, 0) & "." &
                                             GetChildChildNodeInnerText(GetChildNode(node, 13).FirstChild, 1) & "." &
                                             GetChildChildNodeInnerText(GetChildNode(node, 13).FirstChild, 2) & "." &
                                             GetChildChildNodeInnerText(GetChildNode(node, 13).FirstChild, 3)

                            End If
                        End With
                        discoveredDevList.Add(deviceInfo)

                    End If
                Next
            Else
                discoveredDevList = New List(Of DiscoveredDeviceInfo)(0)
            End If

        Catch ex As Exception
            discoveredDevList = New List(Of DiscoveredDeviceInfo)(0)
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try
        Return discoveredDevList
    End Function

    ''' <summary>
    ''' Parses a supervisor list reply into SupervisoryDeviceInfo entries (child 0 device name,
    ''' child 1 user name, child 2 online flag) and sets p_GetSupervisoryDeviceListStatus to 0. A
    ''' reply without /Response/listof returns Nothing and stores the StatusResult Code instead. An
    ''' empty reply returns Nothing without touching the status.
    ''' </summary>
    Friend Function GetSupervisoryDeviceList(response As String) As List(Of SupervisoryDeviceInfo)

        Dim supervList As List(Of SupervisoryDeviceInfo) = Nothing

        Try

            If Not String.IsNullOrEmpty(response) Then

                Dim resXmlDoc As New XmlDocument With {.XmlResolver = Nothing}
                resXmlDoc.LoadXml(response)
                Dim node As XmlNode = resXmlDoc.SelectSingleNode("/Response/listof")

                If Not node Is Nothing Then

                    Dim nodes As XmlNodeList = resXmlDoc.SelectNodes("/Response/listof/list")
                    If Not nodes Is Nothing Then

                        supervList = New List(Of SupervisoryDeviceInfo)(nodes.Count)

                        For Each listNode As XmlNode In nodes

                            Dim deviceName As String = listNode.ChildNodes(0).ChildNodes(0).InnerText
                            Dim userName As String = listNode.ChildNodes(1).ChildNodes(0).InnerText
                            ' Boolean.Parse accepts "true" or "false" in any case; any other text
                            ' throws, and the whole result becomes Nothing.
                            Dim onlineStatus As Boolean = Boolean.Parse(listNode.ChildNodes(2).ChildNodes(0).InnerText)

                            supervList.Add(New SupervisoryDeviceInfo With {.DeviceName = deviceName, .UserName = userName, .OnlineStatus = onlineStatus})

                        Next

                        p_GetSupervisoryDeviceListStatus = 0

                    End If

                Else

                    ' Without a list, the status comes from the Code attribute of
                    ' /Response/StatusResult. A StatusResult that has attributes but no Code
                    ' attribute throws, and the result is Nothing.
                    Dim statusResult As XmlNode = resXmlDoc.SelectSingleNode("/Response/StatusResult")
                    If Not statusResult Is Nothing Then
                        If statusResult.Attributes.Count > 0 Then
                            Dim attributeCode As String = statusResult.Attributes("Code").Value
                            p_GetSupervisoryDeviceListStatus = GetInt(attributeCode)
                        End If
                    End If

                End If

            End If

        Catch ex As Exception
            supervList = Nothing
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try

        Return supervList
    End Function

    ''' <summary>
    ''' Reads only the first list element of the reply. Inside it, child 3 and then that node's
    ''' first child hold one node per trunk, with number, type, network number and name at children
    ''' 0 to 3. Trunks of type 195 or 343 are kept and others dropped. An empty list, a missing
    ''' child or a parse failure returns Nothing.
    ''' </summary>
    Private Function GetTrunkList(response As String) As List(Of ClsTrunkInfo)

        Dim trunkList As List(Of ClsTrunkInfo) = Nothing

        Try

            Dim resXmlDoc As New XmlDocument With {.XmlResolver = Nothing}
            resXmlDoc.LoadXml(response)
            Dim nodes As XmlNodeList = resXmlDoc.SelectNodes("/Response/listof/list")

            If Not nodes Is Nothing Then

                If nodes.Count > 0 Then

                    Dim nodes_2 As XmlNodeList = nodes(0).ChildNodes(3).ChildNodes(0).ChildNodes

                    If Not nodes_2 Is Nothing Then

                        trunkList = New List(Of ClsTrunkInfo)(nodes_2.Count)

                        For Each node As XmlNode In nodes_2

                            Dim trunkNumber As UShort = UShort.Parse(node.ChildNodes(0).ChildNodes(0).InnerText)
                            Dim trunkType As Integer = Integer.Parse(node.ChildNodes(1).ChildNodes(0).InnerText)
                            Dim networkNumber As UShort = UShort.Parse(node.ChildNodes(2).ChildNodes(0).InnerText)
                            Dim trunkName As String = node.ChildNodes(3).ChildNodes(0).InnerText

                            If trunkType = 195 Or trunkType = 343 Then

                                Dim trunkInfo As New ClsTrunkInfo With {.TrunkNumber = trunkNumber, .TrunkType = trunkType, .NetworkNumber = networkNumber, .TrunkName = trunkName}

                                trunkList.Add(trunkInfo)

                            End If

                        Next node

                    End If

                End If

            End If

        Catch ex As Exception
            trunkList = Nothing
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try

        Return trunkList
    End Function

    ''' <summary>
    ''' Builds a dtDiscoveredDevice table from the same positional layout as GetDiscoveredDevices,
    ''' but without filtering, guards or a Try. A short device list or a bad number therefore throws
    ''' to the caller.
    ''' </summary>
    Private Function GetDiscoveredDevicesDT(response As String) As DataSet_Info.dtDiscoveredDeviceDataTable
        Dim discoveredDevDT As New DataSet_Info.dtDiscoveredDeviceDataTable
        Dim resXmlDoc As New XmlDocument
        resXmlDoc.XmlResolver = Nothing
        resXmlDoc.LoadXml(response)
        Dim nodes As XmlNodeList = resXmlDoc.SelectNodes("/Response/command/parameters/parameter[4]/data/list/listElement/list")
        For Each node As XmlNode In nodes
            Dim devName As String = node.ChildNodes(0).ChildNodes(0).InnerText
            Dim sysName As String = node.ChildNodes(1).ChildNodes(0).InnerText
            Dim macAddress As Byte = Byte.Parse(node.ChildNodes(2).ChildNodes(0).InnerText)
            Dim devModelID As UInt32 = UInt32.Parse(node.ChildNodes(3).ChildNodes(0).InnerText)
            Dim devStatusID As UInt32 = UInt32.Parse(node.ChildNodes(4).ChildNodes(0).InnerText)
            Dim dispName As String = node.ChildNodes(8).ChildNodes(0).InnerText
            Dim bacNetOID As String = node.ChildNodes(9).ChildNodes(0).Attributes("id").Value & ":" & node.ChildNodes(9).ChildNodes(0).InnerText

            Dim devDiscRow As DataSet_Info.dtDiscoveredDeviceRow = discoveredDevDT.NewdtDiscoveredDeviceRow
            With devDiscRow
                .DeviceName = devName
                .SystemName = sysName
                .MacAddress = macAddress
                .ModelEnum = devModelID
                .StatusEnum = devStatusID
                .DisplayName = dispName
                .DeviceBACoid = bacNetOID
            End With
            discoveredDevDT.AdddtDiscoveredDeviceRow(devDiscRow)

        Next
        Return discoveredDevDT

    End Function

    ''' <summary>
    ''' Maps selected operation rows to Params that all use ID "10": type 2 gives "1", type 3 gives
    ''' "2" and type 5 gives "30", and a final Param with value "13" follows. For example, selected
    ''' rows of types 3 and 5 give values "2", "30", "13". A Nothing table still yields the single
    ''' "13" entry, and an exception returns Nothing.
    ''' </summary>
    Private Function FileTransferList(loadOperation As DataSet_Info.dtOperationDataTable) As List(Of Param)
        Dim result As List(Of Param) = Nothing
        Try

            result = New List(Of Param)

            If Not loadOperation Is Nothing Then
                With loadOperation
                    ' AcceptChanges commits pending edits first, so the loop sees current values
                    ' and rows deleted but not yet committed are gone.
                    .AcceptChanges()
                    If .Rows.Count > 0 Then
                        For Each CodeRow As DataSet_Info.dtOperationRow In .Rows
                            If CodeRow.oSelected Then
                                Dim param As New Param With {.ID = "10"}
                                Select Case CodeRow.oType
                                    Case 2
                                        ' Boot
                                        param.Value = "1"
                                    Case 3
                                        ' Main
                                        param.Value = "2"
                                    ' Type 4 and any unlisted type assign no value, leaving the
                                    ' Length test below to decide whether such a row is added.
                                    Case 4
                                        ' Application
                                    Case 5
                                        ' Parameters
                                        param.Value = "30"
                                End Select
                                If param.Value.Length > 0 Then result.Add(param)
                            End If
                        Next
                    End If
                End With
            End If

            ' Automatically added.
            Dim parProgram As New Param With {.ID = "10", .Value = "13"}
            ' Appended after the loop in every call that gets this far, so "13" is the last entry.
            result.Add(parProgram)

        Catch ex As Exception
            result = Nothing
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try

        Return result
    End Function

    Private Function CreateParameterXmlElem(ByRef xmlDoc As XmlDocument, id As String, dataType As String, innerText As String, Optional idOrSet As String = "", Optional SubItemElem As XmlElement = Nothing) As XmlElement
        Dim xmlElem As XmlElement = Nothing
        Try

            Dim OK As Boolean = False

            If Not xmlDoc Is Nothing Then

                xmlElem = xmlDoc.CreateElement("parameter")
                If Not xmlElem Is Nothing Then

                    xmlElem.SetAttribute("internalParm", "false")
                    xmlElem.SetAttribute("id", id)

                    Dim xmlChildElem As XmlElement = xmlDoc.CreateElement("data")
                    If Not xmlChildElem Is Nothing Then

                        Dim xmlChildElem2 As XmlElement = CreateSimpleDataChildElem(xmlDoc, dataType, innerText, idOrSet, SubItemElem)

                        If Not xmlChildElem2 Is Nothing Then
                            xmlChildElem.AppendChild(xmlChildElem2)
                        End If

                        xmlElem.AppendChild(xmlChildElem)

                    End If

                End If

            End If

        Catch ex As Exception
            xmlElem = Nothing
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try

        Return xmlElem
    End Function

    ''' <summary>
    ''' Creates the typed value element. dataType may hold an element name and an attribute name
    ''' separated by the first space: "enum set" with idOrSet "1222" and text "3" gives &lt;enum
    ''' set="1222"&gt;3&lt;/enum&gt;. Without a space, a supplied SubItemElem is either returned as
    ''' it is or, with AppendAsChild, placed under a new element after its text. Otherwise a plain
    ''' element holding the text is made. An empty dataType returns Nothing.
    ''' </summary>
    Private Function CreateSimpleDataChildElem(ByRef xmlDoc As XmlDocument, dataType As String, innerText As String, Optional idOrSet As String = "", Optional SubItemElem As XmlElement = Nothing, Optional AppendAsChild As Boolean = False) As XmlElement
        Dim xmlElem As XmlElement = Nothing
        Try

            Dim L, R, V, H As String
            L = ""
            R = ""
            V = dataType
            H = ""
            Dim I As Integer

            If Not xmlDoc Is Nothing Then

                ' InStr is 1-based. For "enum set" the space is at 5, so Left gives "enum" and Mid
                ' from 6 gives "set".
                I = InStr(V, Space(1))
                If I > 0 Then
                    L = Left(V, I - 1)
                    R = Mid(V, I + 1)
                Else
                    L = V
                    R = ""
                End If
                If Len(L) > 0 Then
                    If Len(R) > 0 Then
                        xmlElem = xmlDoc.CreateElement(L)
                        If Not xmlElem Is Nothing Then
                            xmlElem.SetAttribute(R, idOrSet)
                            xmlElem.InnerText = innerText
                        End If
                    Else
                        If SubItemElem IsNot Nothing Then
                            If AppendAsChild Then
                                xmlElem = xmlDoc.CreateElement(L)
                                If xmlElem IsNot Nothing Then
                                    xmlElem.InnerText = innerText
                                    xmlElem.AppendChild(SubItemElem)
                                End If
                            Else
                                xmlElem = SubItemElem
                            End If
                        Else
                            xmlElem = xmlDoc.CreateElement(L)
                            If xmlElem IsNot Nothing Then
                                xmlElem.InnerText = innerText
                            End If
                        End If
                    End If
                End If

            End If

        Catch ex As Exception
            xmlElem = Nothing
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try

        Return xmlElem
    End Function

    ''' <summary>
    ''' Builds a parameter whose enum element carries both text and set attributes, written in that
    ''' order, with the value as its text.
    ''' </summary>
    Private Function CreateEnumTextParameterXmlElem(ByRef xmlDoc As XmlDocument, id As String, set_value As String, text_value As String, innerText As String) As XmlElement
        Dim xmlElem As XmlElement = Nothing
        Try

            Dim OK As Boolean = False

            If Not xmlDoc Is Nothing Then

                xmlElem = xmlDoc.CreateElement("parameter")
                If Not xmlElem Is Nothing Then

                    xmlElem.SetAttribute("internalParm", "false")
                    xmlElem.SetAttribute("id", id)

                    Dim xmlChildElem As XmlElement = xmlDoc.CreateElement("data")
                    If Not xmlChildElem Is Nothing Then

                        Dim xmlChildElem2 As XmlElement = xmlDoc.CreateElement("enum")
                        If Not xmlChildElem2 Is Nothing Then
                            xmlChildElem2.SetAttribute("text", text_value)
                            xmlChildElem2.SetAttribute("set", set_value)
                            xmlChildElem2.InnerText = innerText
                        End If

                        If Not xmlChildElem2 Is Nothing Then
                            xmlChildElem.AppendChild(xmlChildElem2)
                        End If

                        xmlElem.AppendChild(xmlChildElem)

                    End If

                End If

            End If

        Catch ex As Exception
            xmlElem = Nothing
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try

        Return xmlElem
    End Function

    ''' <summary>
    ''' Builds a parameter holding &lt;listof&gt; with one &lt;BACoid id=…&gt;value&lt;/BACoid&gt;
    ''' per Param, in list order. An empty list gives an empty listof, and a Nothing list returns
    ''' Nothing. With FileTransferList output, every entry has id "10".
    ''' </summary>
    Private Function CreateListofParameterXmlElem(ByRef xmlDoc As XmlDocument, id As String, Params As List(Of Param)) As XmlElement
        Dim xmlElem As XmlElement = Nothing
        Try

            If Not Params Is Nothing Then

                If Not xmlDoc Is Nothing Then

                    xmlElem = xmlDoc.CreateElement("parameter")
                    If Not xmlElem Is Nothing Then

                        xmlElem.SetAttribute("internalParm", "false")
                        xmlElem.SetAttribute("id", id)

                        Dim xmlChildElem As XmlElement = xmlDoc.CreateElement("data")
                        If Not xmlChildElem Is Nothing Then

                            Dim xmlChildElem2 As XmlElement = xmlDoc.CreateElement("listof")
                            If Not xmlChildElem2 Is Nothing Then

                                For Each param As Param In Params

                                    Dim xmlChildElemListOf As XmlElement = xmlDoc.CreateElement("BACoid")
                                    If Not xmlChildElemListOf Is Nothing Then
                                        xmlChildElemListOf.SetAttribute("id", param.ID)
                                        xmlChildElemListOf.InnerText = param.Value
                                    End If

                                    If Not xmlChildElemListOf Is Nothing Then
                                        xmlChildElem2.AppendChild(xmlChildElemListOf)
                                    End If

                                Next

                                xmlChildElem.AppendChild(xmlChildElem2)

                            End If

                            xmlElem.AppendChild(xmlChildElem)

                        End If

                    End If

                End If

            End If

        Catch ex As Exception
            xmlElem = Nothing
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try

        Return xmlElem
    End Function

    ''' <summary>
    ''' Builds a GetAttribute request for the property ids in attributes at reference.
    ''' ("/$MSTP:0:i.7:8:4194303", "70") gives &lt;item propertyList="70"
    ''' reference="/$MSTP:0:i.7:8:4194303" /&gt;. The doubled braces put Ref="{00000000-…}" in the
    ''' output.
    ''' </summary>
    Friend Function BuildReadAttrRequest(reference As String, attributes As String) As String
        Try

            Dim sb As New System.Text.StringBuilder
            sb.Append("<?xml version=""1.0""?>")
            sb.Append("<Request>")

            sb.AppendFormat("<Function Id=""{0}"" Ref=""{{00000000-0000-0000-0000-000000000000}}"">", CUShort(FunctionId.GetAttribute))
            sb.AppendFormat("<item propertyList=""{0}"" reference=""{1}"" />", attributes, reference)
            sb.Append("</Function>")
            sb.Append("</Request>")

            Return sb.ToString

        Catch ex As Exception
            BuildReadAttrRequest = String.Empty
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds a PutAttribute write of property 2390 on class 862, with the new name in a string
    ''' element. It has no Try, so errors reach the caller. The reference is part of the format
    ''' string, so braces in it would throw.
    ''' </summary>
    Friend Function BuildWriteDeviceNameRequest(reference As String, newDeviceName As String) As String

        Dim sb As New System.Text.StringBuilder
        sb.Append("<?xml version=""1.0""?>")
        sb.Append("<Request>")

        sb.AppendFormat("<Function Id=""{0}"" Ref=""{{00000000-0000-0000-0000-000000000000}}"">", CUShort(FunctionId.PutAttribute))
        sb.AppendFormat("<object classid=""862"" ref=""" & reference & """>")
        sb.Append("<property id=""2390"">")
        sb.Append("<data>")
        sb.Append("<string>" & newDeviceName.ToString & "</string>")
        sb.Append("</data>")
        sb.Append("</property>")
        sb.Append("</object>")
        sb.Append("</Function>")
        sb.Append("</Request>")

        Return sb.ToString

    End Function

    ''' <summary>
    ''' Builds the PutAttribute write of property 65530 on class 862 that SetInstanceNumber sends,
    ''' carrying the new number as unsignedLong.
    ''' </summary>
    Friend Function BuildWriteInstanceNumberRequest(reference As String, newInstanceNumber As ULong) As String

        Dim sb As New System.Text.StringBuilder
        sb.Append("<?xml version=""1.0""?>")
        sb.Append("<Request>")

        sb.AppendFormat("<Function Id=""{0}"" Ref=""{{00000000-0000-0000-0000-000000000000}}"">", CUShort(FunctionId.PutAttribute))
        sb.AppendFormat("<object classid=""862"" ref=""" & reference & """>")
        sb.Append("<property id=""65530"">")
        sb.Append("<data>")
        sb.Append("<unsignedLong>" & newInstanceNumber.ToString & "</unsignedLong>")
        sb.Append("</data>")
        sb.Append("</property>")
        sb.Append("</object>")
        sb.Append("</Function>")
        sb.Append("</Request>")

        Return sb.ToString

    End Function

    ''' <summary>
    ''' Builds a PutAttribute request from objectInfo. The type is lower-cased for the type
    ''' attribute and element name but matched upper-cased, so "Enum" and "ENUM" take the same
    ''' branch. Returns "" for a Nothing objectInfo or on error.
    ''' </summary>
    Friend Function BuildWriteAttrRequest(reference As String, ByRef objectInfo As ClsObjectInfo) As String

        Dim result As String = String.Empty

        Try

            If Not objectInfo Is Nothing Then

                Dim propertyID As String = objectInfo.PropertyID.ToString
                Dim propertyDataType As String = objectInfo.PropertyDataType.ToLower
                Dim propertyValue As String = objectInfo.PropertyValue
                ' A ClassId of 0 is treated as absent, and the classid attribute then takes the
                ' property id instead; ClassId 0 with PropertyID 12 gives classid="12".
                Dim ClassId As String = IIf(objectInfo.ClassId = 0, "", objectInfo.ClassId.ToString).ToString

                Dim sb As New System.Text.StringBuilder
                sb.Append("<?xml version=""1.0""?>")
                sb.Append("<Request>")

                sb.AppendFormat("<Function Id=""{0}"" Ref=""{{00000000-0000-0000-0000-000000000000}}"">", CUShort(FunctionId.PutAttribute))
                sb.AppendFormat("<object classid=""{0}"" ref=""{1}"">", IIf(ClassId.Length > 0, ClassId, propertyID), reference)
                sb.AppendFormat("<property id=""{0}"" type=""{1}"">", propertyID, propertyDataType)

                Select Case propertyDataType.ToUpper

                    Case "ENUM"
                        Dim enumSet_ID As String = objectInfo.PropertyEnumSet_ID.ToString
                        ' The enum's text attribute comes from GetMSEAStringFromDictionary with
                        ' key "800" and the set id; the value itself becomes the element body.
                        Dim enumText_Value As String = ClsEnum.m_MSEA_Dictionary.GetMSEAStringFromDictionary("800", enumSet_ID)
                        sb.AppendFormat("<data><{0} set=""{2}"" text=""{3}"">{1}</{0}></data>", propertyDataType, propertyValue, enumSet_ID, enumText_Value)

                    Case "STRUCT" 'Device Routing
                        ' STRUCT values have the form "lan|device", each part "name:value", with
                        ' exactly one "|" and one ":" per part. For example, "X:3|Y:7" writes a
                        ' BACoid with text 7 whose id is the enum 508 id of "Y", then two fixed
                        ' elements, then a BACoid id="8" with text 3. Any other shape writes the
                        ' property with no data element.
                        Dim Element() As String = Split(propertyValue, "|", -1, CompareMethod.Binary)
                        If Element.GetUpperBound(0) = 1 Then
                            Dim Lan_Address() As String = Split(Element(0), ":", -1, CompareMethod.Binary)
                            Dim Device_Address() As String = Split(Element(1), ":", -1, CompareMethod.Binary)
                            If Device_Address.GetUpperBound(0) = 1 Then
                                If Lan_Address.GetUpperBound(0) = 1 Then
                                    Dim oid As Integer = ClsEnum.GetEnumIDFromText(508, Device_Address(0))
                                    Dim StructData As String = ""
                                    StructData = StructData & "<structElement><BACoid id=""" & oid.ToString & """>" & Device_Address(1) & "</BACoid></structElement>"
                                    StructData = StructData & "<structElement><enum set=""509"">85</enum></structElement>"
                                    StructData = StructData & "<structElement><unsignedShort>65535</unsignedShort></structElement>"
                                    StructData = StructData & "<structElement><BACoid id=""8"">" & Lan_Address(1) & "</BACoid></structElement>"
                                    sb.AppendFormat("<data><struct>{0}</struct></data>", StructData)
                                End If
                            End If
                        End If

                    Case Else
                        ' Other types become an element named after the type that holds the
                        ' escaped value; type "string" with value "a<b" gives
                        ' <string>a&lt;b</string>.
                        sb.AppendFormat("<data><{0}>{1}</{0}></data>", propertyDataType, SecurityElement.Escape(propertyValue))

                End Select

                sb.Append("</property>")
                sb.Append("</object>")
                sb.Append("</Function>")
                sb.Append("</Request>")

                result = sb.ToString

            End If

        Catch ex As Exception
            result = String.Empty
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Builds a PutAttribute on class 8 where property 1138 gets the DHCP flag. When DHCP is off,
    ''' properties 1135, 1136 and 1137 get the four octets of address, mask and router, with the
    ''' router array wrapped in listof. With DHCP off and any address failing IsValidIPAddress,
    ''' nothing is built and the result is "".
    ''' </summary>
    Friend Function BuildDHCPEnabledRequest(reference As String, dhcpEnabled As Boolean, Optional ipAddress As String = "", Optional ipMask As String = "", Optional ipRouter As String = "") As String
        Dim result As String = ""
        Try

            If (dhcpEnabled OrElse (IsValidIPAddress(ipAddress) AndAlso IsValidIPAddress(ipMask) AndAlso IsValidIPAddress(ipRouter))) Then

                Dim sb As New System.Text.StringBuilder
                sb.Append("<?xml version=""1.0""?>")
                sb.Append("<Request>")

                sb.AppendFormat("<Function Id=""{0}"" Ref=""{{00000000-0000-0000-0000-000000000000}}"">", CUShort(FunctionId.PutAttribute))
                sb.AppendFormat("<object classid=""{0}"" ref=""{1}"">", "8", reference)
                sb.AppendFormat("<property id=""{0}"">", "1138")
                sb.AppendFormat("<data><boolean>{0}</boolean></data>", IIf(dhcpEnabled, "true", "false").ToString)
                sb.Append("</property>")

                ' The octets are taken as parts 0 to 3 after Split on "."; a split with fewer than
                ' four parts throws, and the catch returns "".
                If Not dhcpEnabled Then

                    Dim address() As String = Split(ipAddress, ".")
                    sb.AppendFormat("<property id=""{0}"">", "1135")
                    sb.AppendFormat("<data><array>")
                    sb.AppendFormat("<unsignedByte>{0}</unsignedByte>", address(0))
                    sb.AppendFormat("<unsignedByte>{0}</unsignedByte>", address(1))
                    sb.AppendFormat("<unsignedByte>{0}</unsignedByte>", address(2))
                    sb.AppendFormat("<unsignedByte>{0}</unsignedByte>", address(3))
                    sb.AppendFormat("</array></data>")
                    sb.Append("</property>")

                    Dim mask() As String = Split(ipMask, ".")
                    sb.AppendFormat("<property id=""{0}"">", "1136")
                    sb.AppendFormat("<data><array>")
                    sb.AppendFormat("<unsignedByte>{0}</unsignedByte>", mask(0))
                    sb.AppendFormat("<unsignedByte>{0}</unsignedByte>", mask(1))
                    sb.AppendFormat("<unsignedByte>{0}</unsignedByte>", mask(2))
                    sb.AppendFormat("<unsignedByte>{0}</unsignedByte>", mask(3))
                    sb.AppendFormat("</array></data>")
                    sb.Append("</property>")

                    Dim router() As String = Split(ipRouter, ".")
                    sb.AppendFormat("<property id=""{0}"">", "1137")
                    sb.AppendFormat("<data><listof><array>")
                    sb.AppendFormat("<unsignedByte>{0}</unsignedByte>", router(0))
                    sb.AppendFormat("<unsignedByte>{0}</unsignedByte>", router(1))
                    sb.AppendFormat("<unsignedByte>{0}</unsignedByte>", router(2))
                    sb.AppendFormat("<unsignedByte>{0}</unsignedByte>", router(3))
                    sb.AppendFormat("</array></listof></data>")
                    sb.Append("</property>")

                End If

                sb.Append("</object>")
                sb.Append("</Function>")
                sb.Append("</Request>")

                result = sb.ToString

            End If

        Catch ex As Exception
            result = String.Empty
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Builds the CloseCommsConnection request, which carries no parameters.
    ''' </summary>
    Private Function BuildDisconnectRequest() As String

        Dim sb As New System.Text.StringBuilder
        sb.Append("<?xml version=""1.0""?>")
        sb.Append("<Request>")

        sb.AppendFormat("<Function Id=""{0}"" Ref=""00000000-0000-0000-0000-000000000000"">", CUShort(FunctionId.CloseCommsConnection))
        sb.Append("</Function>")
        sb.Append("</Request>")

        Return sb.ToString

    End Function

    ''' <summary>
    ''' Builds the GetCommandStatus poll used by CheckCommandStatus: command 1 with one
    ''' unsignedShort parameter of value 1.
    ''' </summary>
    Friend Function BuildGetCommandStatusRequest() As String

        Dim sb As New System.Text.StringBuilder
        sb.Append("<?xml version=""1.0""?>")
        sb.Append("<Request>")

        sb.AppendFormat("<Function Id=""{0}"" Ref=""00000000-0000-0000-0000-000000000000"">", CUShort(FunctionId.GetCommandStatus))
        sb.Append("<command id=""1"">")
        sb.Append("<parameters>")
        sb.Append(FormatCommandParameter(1, "<unsignedShort>" & CUShort(1).ToString & "</unsignedShort>"))
        sb.Append("</parameters>")
        sb.Append("</command>")
        sb.Append("</Function>")
        sb.Append("</Request>")

        Return sb.ToString

    End Function

    ''' <summary>
    ''' Builds the GetDownloadActions request through the DOM with three string parameters: CAF file
    ''' name, MAC address and instance number, all sent as text. Returns "" on error.
    ''' </summary>
    Private Function BuildGetDownloadActionsRequest(CAFFilename As String, MACAddress As UInt32, instanceNumber As ULong) As String
        Dim result As String
        Try

            Dim xmlDoc As New XmlDocument
            Dim request As XmlNode = xmlDoc.CreateNode(XmlNodeType.Element, "Request", "")

            Dim funcNode As XmlElement = xmlDoc.CreateElement("Function")
            ' SetAttribute is not a format call, so the attribute value here is literally "{{}}",
            ' unlike the Ref="{}" that AppendFormat produces from the same text in the connect
            ' builders.
            funcNode.SetAttribute("Ref", "{{}}")
            funcNode.SetAttribute("Id", CUShort(FunctionId.GetDownloadActions).ToString())

            Dim cmdNode As XmlElement = xmlDoc.CreateElement("command")
            cmdNode.SetAttribute("id", "1")

            Dim paramsNode As XmlElement = xmlDoc.CreateElement("parameters")
            paramsNode.AppendChild(CreateParameterXmlElem(xmlDoc, "1", "string", CAFFilename))
            paramsNode.AppendChild(CreateParameterXmlElem(xmlDoc, "2", "string", MACAddress.ToString))
            paramsNode.AppendChild(CreateParameterXmlElem(xmlDoc, "3", "string", instanceNumber.ToString))

            cmdNode.AppendChild(paramsNode)
            funcNode.AppendChild(cmdNode)
            request.AppendChild(funcNode)
            xmlDoc.AppendChild(request)

            result = xmlDoc.OuterXml

        Catch ex As Exception
            result = ""
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Lists the devices and displays defined in a CAF file as dtDiscoveredDevice rows and stores
    ''' the file's version in p_CAFVersion. Returns Nothing when the file does not load OK, has no
    ''' hardware objects, or an exception occurs.
    ''' </summary>
    Friend Function GetDeviceListDTFromCAF(CAF_Filename As String) As DataSet_Info.dtDiscoveredDeviceDataTable
        Dim dtDiscDev As DataSet_Info.dtDiscoveredDeviceDataTable = Nothing
        Try

            Dim cafObj As New CAF_Abstract

            Dim dev_MacAddress As Byte = 0
            Dim ExpDev_MacAddress As Byte = 0
            Dim RouterMacAddress As Byte = &HFF

            cafObj.LoadCAFFile(CAF_Filename)
            If cafObj.Load_Result = CAF_Abstract.LoadCAFResults.OK Then
                p_CAFVersion = cafObj.Version.ToString
                If cafObj.HardwareObjects.Count > 0 Then
                    dtDiscDev = New DataSet_Info.dtDiscoveredDeviceDataTable()
                    Dim sysName As String = ""
                    sysName = cafObj.SystemName

                    For Each hwEntry As KeyValuePair(Of String, HWDevice) In cafObj.HardwareObjects
                        Dim cafHWObj As HWDevice = hwEntry.Value

                        Select Case cafHWObj.HWType

                            Case HWDevice.HWTypes.Device

                                Dim devDetails As HWDevice_Dev = CType(cafHWObj.Details, HWDevice_Dev)
                                If Not devDetails Is Nothing Then

                                    Select Case cafHWObj.ClassID

                                        ' Class 194 entries set the MAC that later 598 and 670
                                        ' entries use as their router MAC, so the result depends
                                        ' on the order of HardwareObjects. A 194 entry with MAC 4
                                        ' followed by a 598 entry with MAC 1 gives rows (MAC 4,
                                        ' router 255) and (MAC 1, router 4). A 598 or 670 entry
                                        ' seen before any 194 entry gets router 0, and other class
                                        ' ids reuse the MAC and router of the previous entry.
                                        Case 194
                                            dev_MacAddress = devDetails.MACAddress
                                            ExpDev_MacAddress = dev_MacAddress
                                            RouterMacAddress = &HFF
                                        Case 598, 670
                                            ExpDev_MacAddress = devDetails.MACAddress
                                            RouterMacAddress = dev_MacAddress
                                    End Select

                                    If (Not RouterMacAddress < 0) Then

                                        Dim devDiscRow As DataSet_Info.dtDiscoveredDeviceRow = dtDiscDev.NewdtDiscoveredDeviceRow()
                                        With devDiscRow
                                            .DeviceName = devDetails.Name
                                            .SystemName = sysName
                                            .MacAddress = ExpDev_MacAddress
                                            ' ModelEnum is filled with the hardware type, not a
                                            ' model id; the model name comes from the file.
                                            .ModelEnum = cafHWObj.HWType
                                            .ModelName = devDetails.ModelName
                                            .DeviceBACoid = cafHWObj.ObjectID.ToString()
                                            .RouterMacAddress = RouterMacAddress
                                            .Device_ClassID = cafHWObj.ClassID
                                        End With
                                        dtDiscDev.AdddtDiscoveredDeviceRow(devDiscRow)

                                    Else
                                        MsgBox("NOTE: the tool was not able to get from the controller the RouterMacAddress for the Exp. Module !!!")
                                    End If

                                End If

                            ' Displays use their own MAC and router 255 and leave unchanged the
                            ' values carried over for device entries.
                            Case HWDevice.HWTypes.Display

                                Dim displDetails As HWDevice_Displ = CType(cafHWObj.Details, HWDevice_Displ)

                                Dim devDiscRow As DataSet_Info.dtDiscoveredDeviceRow = dtDiscDev.NewdtDiscoveredDeviceRow()
                                With devDiscRow
                                    .DeviceName = displDetails.Name
                                    .SystemName = sysName
                                    .MacAddress = displDetails.MACAddress
                                    .ModelEnum = cafHWObj.HWType
                                    .ModelName = displDetails.ModelName
                                    .DeviceBACoid = cafHWObj.ObjectID.ToString()
                                    .RouterMacAddress = &HFF
                                    .Device_ClassID = cafHWObj.ClassID
                                End With
                                dtDiscDev.AdddtDiscoveredDeviceRow(devDiscRow)

                        End Select

                    Next

                End If

            End If

        Catch ex As Exception
            dtDiscDev = Nothing
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try

        Return dtDiscDev
    End Function

    ''' <summary>
    ''' Builds GetControllerPackageData with the model name and the two version numbers as string
    ''' parameters 1 to 3. Braces in the model name would make FormatCommandParameter throw, and the
    ''' result would be "".
    ''' </summary>
    Public Function BuildGetControllerPackageDataRequest(ByRef controllerInfo As ClsControllerInfo) As String
        Try

            Dim sb As New System.Text.StringBuilder
            sb.Append("<?xml version=""1.0""?>")
            sb.Append("<Request>")

            sb.AppendFormat("<Function Id=""{0}"" Ref=""00000000-0000-0000-0000-000000000000"">", CUShort(FunctionId.GetControllerPackageData))

            sb.Append("<command id=""1"">")
            sb.Append("<parameters>")
            sb.Append(FormatCommandParameter(1, "<string>" & controllerInfo.ModelName & "</string>"))
            sb.Append(FormatCommandParameter(2, "<string>" & controllerInfo.ASCversion.ToString & "</string>"))
            sb.Append(FormatCommandParameter(3, "<string>" & controllerInfo.DMCSversion.ToString & "</string>"))
            sb.Append("</parameters>")
            sb.Append("</command>")

            sb.Append("</Function>")
            sb.Append("</Request>")

            Return sb.ToString

        Catch ex As Exception
            BuildGetControllerPackageDataRequest = ""
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the release history should be shown, that is, when the user's registry
    ''' value is absent or differs from the running version string. The dialog opens only if
    ''' ReleaseHistory.rtf exists in the application folder, yet the result stays True without the
    ''' file. An exception returns False.
    ''' </summary>
    Friend Function ShowReleaseHistory() As Boolean

        Dim result As Boolean = False
        Try

            ' Registry.GetValue returns Nothing when the key or the value is absent, which counts
            ' as never shown.
            If My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\SolreTra\APLT", "ShownReleaseHistory", Nothing) Is Nothing Then
                result = True
            Else
                Dim appVersion As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\SolreTra\APLT", "ShownReleaseHistory", Nothing).ToString
                If Not My.Application.Info.Version.ToString = appVersion Then
                    result = True
                End If
            End If

            If result Then
                Dim rtfName As String = pGlobalInfo.AppPath & "\ReleaseHistory.rtf"
                If System.IO.File.Exists(rtfName) Then
                    Dim relHist As New FrmReleaseHistory
                    If Not relHist Is Nothing Then
                        relHist.ShowDialog()
                        relHist.Dispose()
                        relHist = Nothing
                    End If
                End If
            End If

        Catch ex As Exception
            result = False
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try

        Return result

    End Function

    ''' <summary>
    ''' Returns False only when device.ControllerNumber is not an integer, after showing the parse
    ''' error with the controller reference as title. Otherwise it reads the controller number from
    ''' the device through GetControllernumber and returns True.
    ''' </summary>
    Private Function SetupIpControllerIfNeeded(controllerReference As String,
                                               trunkNumber As UInteger,
                                               device As FieldController,
                                               ControllerInfo As ClsControllerInfo) As Boolean
        Dim result As Boolean

        Dim doc As New XmlDocument
        Dim ControllerReadReference As String = String.Format("/$MSTP:{0}:i.{1}:8:{2}", trunkNumber, ControllerInfo.InstanceNumber, "4194303")

        Dim fCNumber As Integer
        Dim cNum As String

        Try
            fCNumber = Integer.Parse(device.ControllerNumber)
        Catch ex As Exception
            MsgBox("Error: " & ex.Message, MsgBoxStyle.Critical, controllerReference)
            Return False
        End Try

        cNum = GetControllernumber(ControllerInfo).ToString

        If Not ControllerInfo.ControllerNumber.ToString = cNum Then

        End If

        result = True

        Return result
    End Function

    ''' <summary>
    ''' Returns a fixed name and version pair when the assembly's GuidAttribute equals the built-in
    ''' value, otherwise a pair of empty strings. Guid.ToString yields lower case, so both sides are
    ''' upper-cased before comparing. An assembly without the attribute makes the (0) index throw,
    ''' and the empty pair is returned.
    ''' </summary>
    Friend Function GetEvveDorFeatureInfo() As KeyValuePair(Of String, String)
        Dim res As New KeyValuePair(Of String, String)("", "")
        Try

            Dim appGuid As String = New Guid(CType(My.Application.GetType().Assembly.GetCustomAttributes(GetType(System.Runtime.InteropServices.GuidAttribute), False)(0), System.Runtime.InteropServices.GuidAttribute).Value).ToString()
            Dim currApplGuid As String = UCase(appGuid)

            If currApplGuid = UCase("6DA55AD7-020B-4634-A3CF-196046A92AED") Then
                res = New KeyValuePair(Of String, String)("APLT", "1.x")
            End If

        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try

        Return res

    End Function

    ''' <summary>
    ''' Returns a constant name and version pair; nothing is read from the environment.
    ''' </summary>
    Friend Function GetCCTEvveDorFeatureInfo() As KeyValuePair(Of String, String)
        Dim res As New KeyValuePair(Of String, String)("", "")
        Try

            res = New KeyValuePair(Of String, String)("CCT", "13.x")

        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try

        Return res

    End Function

    ''' <summary>
    ''' Writes the views selected in dgv, with their columns, to filename as RefData_DS XML,
    ''' replacing any existing file. View ID 1 is never exported. Returns 0 on success, -99 when
    ''' nothing is selected or the name is empty, and -999 on error, including a Nothing filename.
    ''' </summary>
    Friend Function ExportCustomViewDefinitionData(ByRef dgv As System.Windows.Forms.DataGridView,
                                                   filename As String) As Integer
        Dim res As Integer = -99
        Try

            If dgv.SelectedRows.Count > 0 AndAlso Not filename.Length = 0 Then

                Dim dsExportData As New RefData_DS

                ' Exporting several views at the same time.
                Dim tViewR As RefData_DS.tViewRow = Nothing
                Dim tViews As New Dictionary(Of Integer, RefData_DS.tViewRow)

                ' Collect each selected view.
                Dim ord As Integer = 1
                ' Selected rows other than view 1 are numbered 1, 2, … in the order SelectedRows
                ' yields them, and the next loop imports them from the highest number down. Three
                ' selected rows of which one is view 1 give keys 1 and 2, imported as 2 and then
                ' 1.
                For Each dv As System.Windows.Forms.DataGridViewRow In dgv.SelectedRows
                    Dim drv As DataRow = CType(dv.DataBoundItem, DataRowView).Row
                    If Not drv Is Nothing Then
                        tViewR = drv
                        If Not tViewR.ID = 1 Then
                            tViews.Add(ord, tViewR)
                            ord += 1
                        End If
                    End If
                Next

                For i As Integer = tViews.Count To 1 Step -1
                    tViewR = tViews(i)
                    If Not tViewR Is Nothing Then

                        ' Import and merge each view data
                        dsExportData.tView.ImportRow(tViewR)

                        ' Columns of each view are taken from pRefData_DS, sorted by SortOrder,
                        ' not from dgv's data source.
                        Dim dvTViewColumn As New DataView(pRefData_DS.tViewColumn, "View_ID =" & tViewR.ID.ToString, "SortOrder", DataViewRowState.CurrentRows)
                        If Not dvTViewColumn Is Nothing Then
                            dsExportData.tViewColumn.Merge(dvTViewColumn.ToTable)
                            dvTViewColumn = Nothing
                        End If

                    End If
                Next

                ' Kill removes an existing file so that WriteXml starts from an empty one.
                If System.IO.File.Exists(filename) Then Kill(filename)
                dsExportData.WriteXml(filename)

                tViews.Clear()
                tViews = Nothing
                res = 0

            End If

        Catch ex As Exception
            res = -999
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try

        Return res
    End Function

    ''' <summary>
    ''' Adds the views in a RefData_DS XML file to dsRefData under new IDs. Returns 0 after
    ''' processing, -1106 when the root element is not RefData_DS, -99 for an empty name or a
    ''' missing file, and -999 on error. Failures while adding a view or merging its columns are
    ''' swallowed, so 0 can be returned with some views absent.
    ''' </summary>
    Friend Function ImportCustomViewDefinitionData(ByRef dsRefData As RefData_DS,
                                                   filename As String) As Integer
        Dim res As Integer = -99
        Try

            If Not filename.Length = 0 Then

                Dim dsImportData As New RefData_DS

                If System.IO.File.Exists(filename) Then

                    Dim isValid As Boolean = False
                    Dim xmlDoc As New XmlDocument
                    If Not xmlDoc Is Nothing Then
                        xmlDoc.XmlResolver = Nothing
                        xmlDoc.Load(filename)
                        ' The root name is checked in a separate XmlDocument, with its resolver
                        ' off, before ReadXml, so files from other data sets are rejected without
                        ' being merged.
                        If xmlDoc.HasChildNodes Then
                            ' Check Root name.
                            If xmlDoc.DocumentElement.Name = "RefData_DS" Then
                                isValid = True
                            End If
                        End If
                        xmlDoc = Nothing
                    End If

                    If isValid Then

                        dsImportData.ReadXml(filename)

                        For Each row As RefData_DS.tViewRow In dsImportData.tView.Rows

                            ' View ID 1 in the file is skipped. Each new view gets the current
                            ' highest ID plus 1, recomputed per view. If dsRefData has no views,
                            ' the maximum stays 1 and nothing is added.
                            If Not row.ID = 1 Then

                                Dim max As Integer = 1
                                Dim dvView As New DataView(dsRefData.tView, "", "ID DESC", DataViewRowState.CurrentRows)
                                If Not dvView Is Nothing Then
                                    If dvView.Count > 0 Then
                                        max = GetInt(dvView(0)("ID")) + 1
                                    End If
                                    dvView = Nothing
                                End If

                                If max > 1 Then

                                    Dim newViewID As Integer = max

                                    ' Insert the Parent Record.
                                    Dim parentRecord As RefData_DS.tViewRow = dsRefData.tView.NewtViewRow
                                    With parentRecord
                                        .ID = newViewID
                                        .Name = row.Name
                                        .IsActive = row.IsActive
                                        .SortOrder = newViewID
                                    End With

                                    Try
                                        dsRefData.tView.AddtViewRow(parentRecord)
                                        dsRefData.tView.AcceptChanges()
                                    Catch ex As Exception

                                    End Try
                                    ' Insert the Parent Record. /end

                                    Dim newViewColumnID As Integer = 1
                                    ' Imported columns are renumbered from the highest existing
                                    ' column ID plus 1 and reattached to the new view. With
                                    ' highest view 5 and highest column 40, an imported view's two
                                    ' columns become IDs 41 and 42 under view 6.
                                    Dim dvViewColumn As New DataView(dsRefData.tViewColumn, "", "ID DESC", DataViewRowState.CurrentRows)
                                    If Not dvViewColumn Is Nothing Then
                                        If dvViewColumn.Count > 0 Then
                                            newViewColumnID = GetInt(dvViewColumn(0)("ID").ToString) + 1
                                        End If
                                        dvViewColumn = Nothing
                                    End If

                                    If newViewColumnID > 0 Then
                                        Dim dvImportedTViewColumn As New DataView(dsImportData.tViewColumn, "View_ID =" & row.ID.ToString, "SortOrder", DataViewRowState.CurrentRows)
                                        If Not dvImportedTViewColumn Is Nothing Then ' Create a copy of tViewColumn from the other DS.
                                            ' Set the desired Table to look at.
                                            Dim dtTViewColumn As New RefData_DS.tViewColumnDataTable
                                            ' Import data from the DataView.
                                            dtTViewColumn.Merge(dvImportedTViewColumn.ToTable)
                                            ' Reset PrimeryKey as the tViewColumn is being used without the tView.
                                            dtTViewColumn.PrimaryKey = Nothing
                                            ' Cycle thru each imported record to update the Parent ID and the Child ID.
                                            For Each dtTViewColumnRow As RefData_DS.tViewColumnRow In dtTViewColumn.Rows
                                                ' The copy's primary key was cleared above, so
                                                ' renumbering cannot collide with IDs still held by
                                                ' rows of the copy that have not been renumbered
                                                ' yet.
                                                With dtTViewColumnRow
                                                    .ID = newViewColumnID
                                                    .View_ID = newViewID
                                                End With
                                                newViewColumnID += 1
                                            Next
                                            dtTViewColumn.AcceptChanges()
                                            Try
                                                dsRefData.tViewColumn.Merge(dtTViewColumn)
                                                dsRefData.tViewColumn.AcceptChanges()
                                                dsRefData.AcceptChanges()
                                            Catch ex As Exception
                                            End Try
                                            dvImportedTViewColumn = Nothing
                                        End If
                                    End If

                                End If

                            End If
                        Next

                        res = 0
                    Else
                        ' Invalid file, it does not contain the target DS.
                        res = -1106
                    End If

                End If

            End If

        Catch ex As Exception
            res = -999
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try

        Return res
    End Function

    ''' <summary>
    ''' Creates a new view from an attribute template XML file. Every Attribute marked
    ''' selected="true" whose data type is recognised and whose object type is in the allowed list
    ''' becomes a tViewColumn row. Returns 0 when the file exists and the run completes, -99 when
    ''' the file is missing, and -999 on any failure. A failure while adding rows leaves the rows
    ''' already added in place.
    ''' </summary>
    Friend Function CreateCustomViewFromCCTAttributeTemplate(ByRef dsRefData As RefData_DS, filename As String) As Integer
        Dim res As Integer = -99
        Try

            If System.IO.File.Exists(filename) Then

                Dim CCTAttribTemplateXMLDoc As New XmlDocument
                CCTAttribTemplateXMLDoc.XmlResolver = Nothing
                CCTAttribTemplateXMLDoc.Load(filename)

                If CCTAttribTemplateXMLDoc.HasChildNodes Then

                    ' The prefix "caf" is bound to the namespace of the root element, so the XPath
                    ' queries match the template's elements whatever namespace URI it declares.
                    Dim xmlMgr As New XmlNamespaceManager(CCTAttribTemplateXMLDoc.NameTable)
                    xmlMgr.AddNamespace("caf", CCTAttribTemplateXMLDoc.DocumentElement.NamespaceURI)
                    Dim rootElem As XmlElement = CCTAttribTemplateXMLDoc.DocumentElement
                    Dim attributesNodeList As XmlNodeList = rootElem.SelectNodes("/caf:Template/caf:Attributes/caf:Attribute", xmlMgr)

                    If attributesNodeList.Count > 0 Then

                        ' As in ImportCustomViewDefinitionData, the new view ID is the highest ID
                        ' plus 1. An empty view table leaves 1, so no view is created, although 0
                        ' is still returned.
                        Dim max As Integer = 1
                        Using dv As New DataView(dsRefData.tView, "", "ID DESC", DataViewRowState.CurrentRows)
                            If Not dv Is Nothing AndAlso dv.Count > 0 Then
                                max = GetInt(dv(0)("ID")) + 1
                            End If
                        End Using

                        If max > 1 Then

                            Dim newViewID As Integer = max
                            '' Insert the Parent Record.
                            Dim parentRecord As RefData_DS.tViewRow = dsRefData.tView.NewtViewRow
                            With parentRecord
                                .ID = newViewID
                                .Name = GetViewNewName(dsRefData, "Imported CCT Attr. Template")
                                .IsActive = True
                                .SortOrder = newViewID
                            End With

                            Try
                                dsRefData.tView.AddtViewRow(parentRecord)
                                dsRefData.tView.AcceptChanges()
                            Catch ex As Exception
                                res = -999
                                GoTo err_label
                            End Try

                            Dim newViewColumnID As Integer = 1
                            Using dv As New DataView(dsRefData.tViewColumn, "", "ID DESC", DataViewRowState.CurrentRows)
                                If Not dv Is Nothing AndAlso dv.Count > 0 Then
                                    newViewColumnID = GetInt(dv(0)("ID").ToString) + 1
                                End If
                            End Using

                            If newViewColumnID > 0 Then

                                ' SortOrder continues from the highest SortOrder across the
                                ' columns of all views, not from 1 for the new view.
                                Dim newSortOrder As Integer = 1
                                Using dv As New DataView(dsRefData.tViewColumn, "", "SortOrder DESC", DataViewRowState.CurrentRows)
                                    If Not dv Is Nothing AndAlso dv.Count > 0 Then
                                        newSortOrder = GetInt(dv(0)("SortOrder").ToString) + 1
                                    End If
                                End Using

                                For Each attributeNode As XmlNode In attributesNodeList

                                    ' GetNamedItem returns Nothing when the selected attribute is
                                    ' absent; .Value then throws into the outer catch, ending the
                                    ' whole run with -999.
                                    Dim selectedAttributeValue As String = attributeNode.Attributes.GetNamedItem("selected").Value

                                    If selectedAttributeValue.ToUpper = "TRUE" Then

                                        Dim dtTViewColumnRow As RefData_DS.tViewColumnRow = dsRefData.tViewColumn.NewtViewColumnRow

                                        With dtTViewColumnRow

                                            .ID = newViewColumnID
                                            .View_ID = newViewID
                                            .SortOrder = newSortOrder
                                            .DataType = String.Empty

                                            Dim elementNode As XmlNode = attributeNode.SelectSingleNode("./caf:Element", xmlMgr)
                                            If Not elementNode Is Nothing Then
                                                .ObjectName = GetStr(elementNode.Attributes.GetNamedItem("Name").Value)
                                                .DisplayLabel = .ObjectName
                                                .ObjectDescription = .ObjectName
                                            End If

                                            Dim bacoidNode As XmlNode = attributeNode.SelectSingleNode("./caf:BacOid", xmlMgr)
                                            If Not bacoidNode Is Nothing Then
                                                .ObjectType_ID = GetInt(bacoidNode.Attributes.GetNamedItem("Class").Value)
                                                .ObjectInstance = GetInt(bacoidNode.Attributes.GetNamedItem("Id").Value)
                                                .AttributeName = ClsEnum.GetEnumText(508, .ObjectType_ID) & ":" & .ObjectInstance.ToString
                                            End If

                                            Dim objectNode As XmlNode = attributeNode.SelectSingleNode("./caf:object", xmlMgr)
                                            If Not objectNode Is Nothing Then
                                                .ObjectReference = GetStr(objectNode.Attributes.GetNamedItem("ref").Value)

                                                Dim propertyNode As XmlNode = objectNode.SelectSingleNode("./caf:property", xmlMgr)
                                                If Not propertyNode Is Nothing Then
                                                    .PropertyID = GetInt(propertyNode.Attributes.GetNamedItem("id").Value)
                                                    .PropertyDisplayName = ClsEnum.GetEnumText(509, .PropertyID)

                                                    Dim dataNode As XmlNode = propertyNode.SelectSingleNode("./caf:data", xmlMgr)
                                                    If Not dataNode Is Nothing Then

                                                        Dim typeNode As XmlNode = Nothing

                                                        ' Types are tried in a fixed order (STRING, FLOAT,
                                                        ' BOOLEAN, UNSIGNEDBYTE, UNSIGNEDSHORT,
                                                        ' UNSIGNEDLONG, ENUM) and the first match wins; only
                                                        ' ENUM also records its set id.
                                                        typeNode = dataNode.SelectSingleNode("./caf:string", xmlMgr)
                                                        If Not typeNode Is Nothing Then .DataType = "STRING"

                                                        If .DataType = String.Empty Then
                                                            typeNode = dataNode.SelectSingleNode("./caf:float", xmlMgr)
                                                            If Not typeNode Is Nothing Then .DataType = "FLOAT"
                                                        End If

                                                        If .DataType = String.Empty Then
                                                            typeNode = dataNode.SelectSingleNode("./caf:boolean", xmlMgr)
                                                            If Not typeNode Is Nothing Then .DataType = "BOOLEAN"
                                                        End If

                                                        If .DataType = String.Empty Then
                                                            typeNode = dataNode.SelectSingleNode("./caf:unsignedByte", xmlMgr)
                                                            If Not typeNode Is Nothing Then .DataType = "UNSIGNEDBYTE"
                                                        End If

                                                        If .DataType = String.Empty Then
                                                            typeNode = dataNode.SelectSingleNode("./caf:unsignedShort", xmlMgr)
                                                            If Not typeNode Is Nothing Then .DataType = "UNSIGNEDSHORT"
                                                        End If

                                                        If .DataType = String.Empty Then
                                                            typeNode = dataNode.SelectSingleNode("./caf:unsignedLong", xmlMgr)
                                                            If Not typeNode Is Nothing Then .DataType = "UNSIGNEDLONG"
                                                        End If

                                                        If .DataType = String.Empty Then
                                                            typeNode = dataNode.SelectSingleNode("./caf:enum", xmlMgr)
                                                            If Not typeNode Is Nothing Then
                                                                .DataType = "ENUM"
                                                                .PropertyEnumSet_ID = GetInt(typeNode.Attributes.GetNamedItem("set").Value)
                                                            End If
                                                        End If

                                                    End If

                                                End If

                                            End If

                                        End With

                                        If Not dtTViewColumnRow.DataType = String.Empty Then
                                            ' The pipes delimit the allowed object type ids so
                                            ' that 1 cannot match inside 13: type 1 searches for
                                            ' "|1|" and is found, while type 6 searches for "|6|"
                                            ' and is not.
                                            If InStr("|0|1|2|3|4|5|13|14|19|", "|" & dtTViewColumnRow.ObjectType_ID.ToString & "|", CompareMethod.Text) > 0 Then
                                                ' A rejected row does not advance the ID or
                                                ' SortOrder counters, so the next accepted row takes
                                                ' the same values. GoTo err_label returns -999
                                                ' without reporting through ErrHnd.
                                                Try
                                                    dsRefData.tViewColumn.AddtViewColumnRow(dtTViewColumnRow)
                                                    dsRefData.tViewColumn.AcceptChanges()
                                                    newViewColumnID += 1
                                                    newSortOrder += 1
                                                Catch ex As Exception
                                                    res = -999
                                                    GoTo err_label
                                                End Try
                                            End If
                                        End If

                                    End If

                                Next

                            End If

                        End If

                    End If

                End If

                CCTAttribTemplateXMLDoc = Nothing
                res = 0

            End If

        Catch ex As Exception
            res = -999
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try
' Reached by GoTo from the add failures, which skips res = 0 and the ErrHnd call.
err_label:
        Return res
    End Function

    ''' <summary>
    ''' Returns the first of prefix1, prefix2, … prefix1000 (number appended without a space) that
    ''' is not yet used as a view name. With "P1" and "P2" taken, prefix "P" gives "P3". Returns ""
    ''' if all 1000 are taken or the filter fails.
    ''' </summary>
    Private Function GetViewNewName(ByRef dsRefData As RefData_DS, prefix As String) As String
        Dim res As String = ""
        Try

            Dim i As Integer = 0
            Dim dv As DataView = Nothing
            Dim name As String = ""
            Do While i < 1000
                i += 1
                name = prefix & i.ToString
                dv = New DataView(dsRefData.tView, "Name = '" & name & "'", "ID DESC", DataViewRowState.CurrentRows)
                If dv Is Nothing OrElse (Not dv Is Nothing AndAlso dv.Count = 0) Then
                    res = name
                    Exit Do
                End If
            Loop

        Catch ex As Exception
            res = ""
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try
        Return res
    End Function

    ''' <summary>
    ''' Sets MultiDowloading on the first matching entry only and returns 0. It returns 1 when no
    ''' entry matches, 2 for an empty list, and -999 on error, such as a Nothing list. BACnet_IP
    ''' matches controller number and instance number together; BACnet_MSTP matches the MAC address
    ''' alone.
    ''' </summary>
    Friend Function SetMultiDowmloadingProp(ByRef controllersInfo As List(Of ClsControllerInfo),
                                            controllerNumber As UInt32,
                                            instanceNumber As ULong,
                                            macAddress As UInt32,
                                            multiDownloading As Boolean) As Integer
        Dim result As Integer
        Try

            If controllersInfo.Count > 0 Then
                result = 1
                If p_ComunicationBusType = EnuComunicationBusType.BACnet_IP Then 'BACnet IP
                    For Each controllerInfo As ClsControllerInfo In controllersInfo
                        If controllerInfo.ControllerNumber = controllerNumber AndAlso controllerInfo.InstanceNumber = instanceNumber Then
                            controllerInfo.MultiDowloading = multiDownloading
                            result = 0
                            Exit For
                        End If
                    Next
                Else 'BACnet MSTP
                    For Each controllerInfo As ClsControllerInfo In controllersInfo
                        If controllerInfo.MacAddress = macAddress Then
                            controllerInfo.MultiDowloading = multiDownloading
                            result = 0
                            Exit For
                        End If
                    Next
                End If
            Else
                result = 2
            End If

        Catch ex As Exception
            result = -999
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' True when no entry is still flagged MultiDowloading, including for an empty list; a Nothing
    ''' list throws and returns False.
    ''' </summary>
    Friend Function IsMultiDownloadingCompleted(ByRef controllersInfo As List(Of ClsControllerInfo)) As Boolean
        Dim result As Boolean = True
        Try

            For Each controllerInfo As ClsControllerInfo In controllersInfo
                If controllerInfo.MultiDowloading Then
                    result = False
                    Exit For
                End If
            Next

        Catch ex As Exception
            result = False
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Clears the existing list in place, so other references to it see it empty. Only if that
    ''' fails is the field replaced by a new list, which those references would not see.
    ''' </summary>
    Friend Sub ClearDiscoveredDevicesList()
        Try
            If Not pallDiscoveredDevices Is Nothing AndAlso pallDiscoveredDevices.Count > 0 Then pallDiscoveredDevices.Clear()

        Catch ex As Exception
            pallDiscoveredDevices = Nothing
            pallDiscoveredDevices = New List(Of DiscoveredDeviceInfo)
        End Try
    End Sub

End Module
