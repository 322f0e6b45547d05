' Holds one controller's identity, status, network settings and download plan, and fills them from
' three sources: an XML device-information reply, a Utils_DS.DeviceListRow, and calls that build a
' table of load operations. ParseXML clears the object but keeps the addresses the request was
' sent with. It then maps each listElement of the reply by its position, using one of two layouts
' chosen by whether the 27th element reads as an IP address. The load plan is kept both as the
' _LoadOperation table and as its XML text in _LoadActionString, and the Update* methods convert
' between the two around every row copy. Exceptions in each method are passed to ErrHnd with the
' class and method name; the Integer-returning methods report 0, -99 when given no row, or -999
' after an exception.
Imports SolreTra.Garvevex.DataAccess.Synchronization.Common
Public Class ClsControllerInfo
    ''' <summary>
    ''' Set True only after ParseXML reads a reply without a StatusResult node and reaches its last
    ''' step without an exception; ClearData, the error branch and any exception during parsing
    ''' leave it False, and UpdateFromDatarow never touches it.
    ''' </summary>
    Private _IsValidData As Boolean
    Private _DeviceName As String
    Private _Description As String
    ''' <summary>
    ''' Read from the third list element of a reply; after the loop, ParseXML looks up ModelName
    ''' from it only when it is nonzero.
    ''' </summary>
    Private _ModelEnum As UInt32
    Private _ModelName As String
    Private _FirmwareVersion As String
    Private _BootCodeVersion As String
    Private _StartupVersion As String
    Private _SystemName As String
    Private _SystemType As Integer
    Private _SystemConfiguration As Integer
    Private _DB_ID As String
    ''' <summary>
    ''' Colon-separated text from list element 11; ParseXML parses the piece after the first colon
    ''' into InstanceNumber.
    ''' </summary>
    Private _DeviceIdentifier As String
    Private _CPU_Usage As Single
    Private _FCBusNetNumber As UInt16
    Private _SABusNetNumber As UInt16
    Private _ObjectMemoryUsage As Single
    ''' <summary>
    ''' A nonzero code gets its text looked up into _JALBERIOSystemStatusDescription at the end of
    ''' ParseXML; zero gives an empty description.
    ''' </summary>
    Private _JALBERIOSystemStatus As UInt16
    Private _JALBERIOSystemStatusDescription As String
    Private _ZStackVersion As String
    Private _RadioIEEEAddress As String
    Private _UnboundReferenceExist As Boolean
    Private _PanId As UInt16
    Private _ZFRCountryCode As UInt16

    ''' <summary>
    ''' Filled only by element 22 of the IP layout and by UpdateFromDatarow; an MSTP reply leaves it
    ''' at the 0 that ClearData sets.
    ''' </summary>
    Private _ControllerNumber As UInt32

    Private _DHCPEnabled As Boolean
    ''' <summary>
    ''' The Orig_ values and the *Updated flags are only carried between this object and the
    ''' DeviceListRow here; nothing in this class compares them with the current values or sets a
    ''' flag.
    ''' </summary>
    Private _Orig_DHCPEnabled As Boolean
    Private _DHCPEnabledUpdated As Boolean
    Private _ComputerName As String
    Private _IPAddress As String
    Private _Orig_IPAddress As String
    Private _IPMask As String
    Private _Orig_IPMask As String
    Private _IPRouter As String
    Private _Orig_IPRouter As String
    Private _ASCversion As Byte
    Private _DMCSversion As Byte
    Private _STDversion As String
    ''' <summary>
    ''' Parsed from DeviceIdentifier at the end of ParseXML, or copied from the row; stays 0 after a
    ''' parse when the identifier has no numeric part after a colon.
    ''' </summary>
    Private _InstanceNumber As UInt64
    Private _Orig_InstNumber As UInt64
    Private _InstanceNumberUpdated As Boolean
    ''' <summary>
    ''' Not set by any XML element; it travels only through the DeviceListRow MACAddress column and
    ''' the save-and-restore in ParseXML.
    ''' </summary>
    Private _MacAddress As UInt32
    Private _RouterMacAddress As Byte
    Private _ActivateAfterTransfer As Boolean
    Private _EnableLogicWhenActivated As Boolean
    Private _Selected As Boolean
    Private _Discovered As Boolean
    Private _CAFFilename As String
    Private _DownloadCAFFilename As String
    ''' <summary>
    ''' Neither the parsers nor the row copies change this after the constructor or ClearData sets
    ''' it.
    ''' </summary>
    Private _OperationType As OperationType
    ''' <summary>
    ''' Typed table of planned load steps keyed by ID, where IDs 0 to 4 have labels; it stays
    ''' Nothing until InitLoadOperation, InserUpdateLoadOperationDT or UpdateLoadOperationDT with
    ''' non-empty text creates it.
    ''' </summary>
    Private _LoadOperation As DataSet_Info.dtOperationDataTable
    ''' <summary>
    ''' XML text from _LoadOperation.WriteXml, or empty when the table is missing or has no rows;
    ''' UpdateLoadOperationDT reads its Length, so it must not be Nothing when that runs.
    ''' </summary>
    Private _LoadActionString As String
    ''' <summary>
    ''' Short summary such as "BOOT+APP" built by UpdateLoadActionDisplay from the required rows of
    ''' _LoadOperation.
    ''' </summary>
    Private _LoadActionDisplay As String
    Private _DownloadStartTime As Date
    Private _DownloadEndTime As Date
    Private _TransferType As Byte
    Private _ASCToDownload As Byte
    Private _DMCToDownload As Byte
    Private _ErrorName As String
    ''' <summary>
    ''' -999 marks an error reply that carried attributes but no Code attribute; 0 means no error
    ''' was recorded.
    ''' </summary>
    Private _ErrorCode As Integer
    Private _MultiDowloading As Boolean
    ''' <summary>
    ''' Untyped reference passed through to and from the DeviceListRow unchanged; ShallowCopy shares
    ''' it rather than duplicating it.
    ''' </summary>
    Private _DeviceObject As Object
    ''' <summary>
    ''' Starts with no valid data and empty text for the fields it names; ComputerName, CAFFilename,
    ''' ZStackVersion, RadioIEEEAddress and JALBERIOSystemStatusDescription are not assigned here
    ''' and stay Nothing until ClearData, a parse or a row copy sets them.
    ''' </summary>
    Public Sub New()
        IsValidData = False
        DeviceName = String.Empty
        Description = String.Empty
        ModelEnum = 0
        ModelName = String.Empty
        FirmwareVersion = String.Empty
        BootCodeVersion = String.Empty
        StartupVersion = String.Empty
        SystemName = String.Empty
        SystemType = 0
        SystemConfiguration = 0
        DB_ID = String.Empty
        DeviceIdentifier = String.Empty
        DHCPEnabled = False
        Orig_DHCPEnabled = False
        DHCPEnabledUpdated = False
        IPAddress = ""
        Orig_IPAddress = ""
        IPMask = ""
        Orig_IPMask = ""
        IPRouter = ""
        Orig_IPRouter = ""
        STDversion = ""
        InstanceNumberUpdated = False
        DownloadCAFFilename = ""
        ' The constructor starts with operation type 2, while ClearData uses 3.
        OperationType = CType(2, SolreTra.Garvevex.DataAccess.Synchronization.Common.OperationType)
        LoadOperation = Nothing
        ' The empty string here lets UpdateLoadOperationDT run on a new object without reading
        ' Length on Nothing.
        LoadActionString = ""
        LoadActionDisplay = ""
        ' Both download times start at the moment of construction, so their difference is zero
        ' until a caller sets them.
        DownloadStartTime = Date.Now
        DownloadEndTime = Date.Now
        TransferType = 0
        ASCToDownload = 0
        DMCToDownload = 0
        ErrorName = String.Empty
        ErrorCode = 0
        MultiDowloading = False
        DeviceObject = Nothing
    End Sub

    Public Property IsValidData() As Boolean
        Get
            Return Me._IsValidData
        End Get
        Set(ByVal value As Boolean)
            Me._IsValidData = value
        End Set
    End Property

    Public Property DeviceName() As String
        Get
            Return Me._DeviceName
        End Get
        Set(ByVal value As String)
            Me._DeviceName = value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return Me._Description
        End Get
        Set(ByVal value As String)
            Me._Description = value
        End Set
    End Property

    Public Property ModelEnum() As UInt32
        Get
            Return Me._ModelEnum
        End Get
        Set(ByVal value As UInt32)
            Me._ModelEnum = value
        End Set
    End Property

    Public Property ModelName() As String
        Get
            Return Me._ModelName
        End Get
        Set(ByVal value As String)
            Me._ModelName = value
        End Set
    End Property

    ''' <summary>
    ''' The MSTP layout reads its first three characters as a number to decide whether to override
    ''' the ASC and DMCS versions.
    ''' </summary>
    Public Property FirmwareVersion() As String
        Get
            Return Me._FirmwareVersion
        End Get
        Set(ByVal value As String)
            Me._FirmwareVersion = value
        End Set
    End Property

    Public Property BootCodeVersion() As String
        Get
            Return Me._BootCodeVersion
        End Get
        Set(ByVal value As String)
            Me._BootCodeVersion = value
        End Set
    End Property

    Public Property StartupVersion() As String
        Get
            Return Me._StartupVersion
        End Get
        Set(ByVal value As String)
            Me._StartupVersion = value
        End Set
    End Property

    Public Property SystemName() As String
        Get
            Return Me._SystemName
        End Get
        Set(ByVal value As String)
            Me._SystemName = value
        End Set
    End Property

    Public Property SystemType() As Integer
        Get
            Return Me._SystemType
        End Get
        Set(ByVal value As Integer)
            Me._SystemType = value
        End Set
    End Property

    Public Property SystemConfiguration() As Integer
        Get
            Return Me._SystemConfiguration
        End Get
        Set(ByVal value As Integer)
            Me._SystemConfiguration = value
        End Set
    End Property

    Public Property DB_ID() As String
        Get
            Return Me._DB_ID
        End Get
        Set(ByVal value As String)
            Me._DB_ID = value
        End Set
    End Property

    ''' <summary>
    ''' Written from list element 11 and split on ":" to derive InstanceNumber.
    ''' </summary>
    Public Property DeviceIdentifier() As String
        Get
            Return Me._DeviceIdentifier
        End Get
        Set(ByVal value As String)
            Me._DeviceIdentifier = value
        End Set
    End Property

    Public Property CPU_Usage() As Single
        Get
            Return Me._CPU_Usage
        End Get
        Set(ByVal value As Single)
            Me._CPU_Usage = value
        End Set
    End Property

    Public Property FCBusNetNumber() As UInt16
        Get
            Return Me._FCBusNetNumber
        End Get
        Set(ByVal value As UInt16)
            Me._FCBusNetNumber = value
        End Set
    End Property

    Public Property SABusNetNumber() As UInt16
        Get
            Return Me._SABusNetNumber
        End Get
        Set(ByVal value As UInt16)
            Me._SABusNetNumber = value
        End Set
    End Property

    Public Property ObjectMemoryUsage() As Single
        Get
            Return Me._ObjectMemoryUsage
        End Get
        Set(ByVal value As Single)
            Me._ObjectMemoryUsage = value
        End Set
    End Property

    Public Property JALBERIOSystemStatus() As UInt16
        Get
            Return Me._JALBERIOSystemStatus
        End Get
        Set(ByVal value As UInt16)
            Me._JALBERIOSystemStatus = value
        End Set
    End Property

    Public Property JALBERIOSystemStatusDescription() As String
        Get
            Return Me._JALBERIOSystemStatusDescription
        End Get
        Set(ByVal value As String)
            Me._JALBERIOSystemStatusDescription = value
        End Set
    End Property

    Public Property ZStackVersion() As String
        Get
            Return Me._ZStackVersion
        End Get
        Set(ByVal value As String)
            Me._ZStackVersion = value
        End Set
    End Property

    Public Property RadioIEEEAddress() As String
        Get
            Return Me._RadioIEEEAddress
        End Get
        Set(ByVal value As String)
            Me._RadioIEEEAddress = value
        End Set
    End Property

    Public Property UnboundReferenceExist() As Boolean
        Get
            Return Me._UnboundReferenceExist
        End Get
        Set(ByVal value As Boolean)
            Me._UnboundReferenceExist = value
        End Set
    End Property

    Public Property PanId() As UInt16
        Get
            Return Me._PanId
        End Get
        Set(ByVal value As UInt16)
            Me._PanId = value
        End Set
    End Property

    Public Property ZFRCountryCode() As UInt16
        Get
            Return Me._ZFRCountryCode
        End Get
        Set(ByVal value As UInt16)
            Me._ZFRCountryCode = value
        End Set
    End Property

    ''' <summary>
    ''' In the IP layout this is filled from a UShort reader, so values above 65535 only arrive
    ''' through UpdateFromDatarow.
    ''' </summary>
    Public Property ControllerNumber() As UInt32
        Get
            Return Me._ControllerNumber
        End Get
        Set(ByVal value As UInt32)
            Me._ControllerNumber = value
        End Set
    End Property

    Public Property DHCPEnabled() As Boolean
        Get
            Return Me._DHCPEnabled
        End Get
        Set(ByVal value As Boolean)
            Me._DHCPEnabled = value
        End Set
    End Property
    Public Property Orig_DHCPEnabled() As Boolean
        Get
            Return Me._Orig_DHCPEnabled
        End Get
        Set(ByVal value As Boolean)
            Me._Orig_DHCPEnabled = value
        End Set
    End Property
    Public Property DHCPEnabledUpdated() As Boolean
        Get
            Return Me._DHCPEnabledUpdated
        End Get
        Set(ByVal value As Boolean)
            Me._DHCPEnabledUpdated = value
        End Set
    End Property

    Public Property ComputerName() As String
        Get
            Return Me._ComputerName
        End Get
        Set(ByVal value As String)
            Me._ComputerName = value
        End Set
    End Property

    Public Property IPAddress() As String
        Get
            Return Me._IPAddress
        End Get
        Set(ByVal value As String)
            Me._IPAddress = value
        End Set
    End Property
    Public Property Orig_IPAddress() As String
        Get
            Return Me._Orig_IPAddress
        End Get
        Set(ByVal value As String)
            Me._Orig_IPAddress = value
        End Set
    End Property

    Public Property IPMask() As String
        Get
            Return Me._IPMask
        End Get
        Set(ByVal value As String)
            Me._IPMask = value
        End Set
    End Property

    Public Property Orig_IPMask() As String
        Get
            Return Me._Orig_IPMask
        End Get
        Set(ByVal value As String)
            Me._Orig_IPMask = value
        End Set
    End Property

    ''' <summary>
    ''' The 27th list element of a reply is both this value and the test ParseXML uses to pick the
    ''' IP layout.
    ''' </summary>
    Public Property IPRouter() As String
        Get
            Return Me._IPRouter
        End Get
        Set(ByVal value As String)
            Me._IPRouter = value
        End Set
    End Property
    Public Property Orig_IPRouter() As String
        Get
            Return Me._Orig_IPRouter
        End Get
        Set(ByVal value As String)
            Me._Orig_IPRouter = value
        End Set
    End Property

    Public Property ASCversion() As Byte
        Get
            Return Me._ASCversion
        End Get
        Set(ByVal value As Byte)
            Me._ASCversion = value
        End Set
    End Property

    Public Property DMCSversion() As Byte
        Get
            Return Me._DMCSversion
        End Get
        Set(ByVal value As Byte)
            Me._DMCSversion = value
        End Set
    End Property

    Public Property STDversion() As String
        Get
            Return Me._STDversion
        End Get
        Set(ByVal value As String)
            Me._STDversion = value
        End Set
    End Property

    Public Property InstanceNumber() As UInt64
        Get
            Return Me._InstanceNumber
        End Get
        Set(ByVal value As UInt64)
            Me._InstanceNumber = value
        End Set
    End Property
    Public Property Orig_InstNumber() As UInt64
        Get
            Return Me._Orig_InstNumber
        End Get
        Set(ByVal value As UInt64)
            Me._Orig_InstNumber = value
        End Set
    End Property

    Public Property InstanceNumberUpdated() As Boolean
        Get
            Return Me._InstanceNumberUpdated
        End Get
        Set(ByVal value As Boolean)
            Me._InstanceNumberUpdated = value
        End Set
    End Property

    Public Property MacAddress() As UInt32
        Get
            Return Me._MacAddress
        End Get
        Set(ByVal value As UInt32)
            Me._MacAddress = value
        End Set
    End Property
    Public Property RouterMacAddress() As Byte
        Get
            Return Me._RouterMacAddress
        End Get
        Set(ByVal value As Byte)
            Me._RouterMacAddress = value
        End Set
    End Property

    Public Property ActivateAfterTransfer() As Boolean
        Get
            Return Me._ActivateAfterTransfer
        End Get
        Set(ByVal value As Boolean)
            Me._ActivateAfterTransfer = value
        End Set
    End Property

    Public Property EnableLogicWhenActivated() As Boolean
        Get
            Return Me._EnableLogicWhenActivated
        End Get
        Set(ByVal value As Boolean)
            Me._EnableLogicWhenActivated = value
        End Set
    End Property

    Public Property Selected() As Boolean
        Get
            Return Me._Selected
        End Get
        Set(ByVal value As Boolean)
            Me._Selected = value
        End Set
    End Property
    Public Property Discovered() As Boolean
        Get
            Return Me._Discovered
        End Get
        Set(ByVal value As Boolean)
            Me._Discovered = value
        End Set
    End Property

    Public Property CAFFilename() As String
        Get
            Return Me._CAFFilename
        End Get
        Set(ByVal value As String)
            Me._CAFFilename = value
        End Set
    End Property
    Public Property DownloadCAFFilename() As String
        Get
            Return Me._DownloadCAFFilename
        End Get
        Set(ByVal value As String)
            Me._DownloadCAFFilename = value
        End Set
    End Property

    Public Property OperationType As OperationType
        Get
            Return Me._OperationType
        End Get
        Set(ByVal value As OperationType)
            Me._OperationType = value
        End Set
    End Property

    ''' <summary>
    ''' Assigning a table here does not refresh LoadActionString or LoadActionDisplay;
    ''' UpdateToDatarow regenerates both before writing a row.
    ''' </summary>
    Public Property LoadOperation() As DataSet_Info.dtOperationDataTable
        Get
            Return Me._LoadOperation
        End Get
        Set(ByVal value As DataSet_Info.dtOperationDataTable)
            Me._LoadOperation = value
        End Set
    End Property
    ''' <summary>
    ''' Assigning text here does not rebuild the table; UpdateFromDatarow calls
    ''' UpdateLoadOperationDT after copying it.
    ''' </summary>
    Public Property LoadActionString As String
        Get
            Return Me._LoadActionString
        End Get
        Set(ByVal value As String)
            Me._LoadActionString = value
        End Set
    End Property

    Public Property LoadActionDisplay As String
        Get
            Return Me._LoadActionDisplay
        End Get
        Set(ByVal value As String)
            Me._LoadActionDisplay = value
        End Set
    End Property

    Public Property DownloadStartTime As Date
        Get
            Return Me._DownloadStartTime
        End Get
        Set(ByVal value As Date)
            Me._DownloadStartTime = value
        End Set
    End Property
    Public Property DownloadEndTime As Date
        Get
            Return Me._DownloadEndTime
        End Get
        Set(ByVal value As Date)
            Me._DownloadEndTime = value
        End Set
    End Property
    Public Property TransferType() As Byte
        Get
            Return Me._TransferType
        End Get
        Set(ByVal value As Byte)
            Me._TransferType = value
        End Set
    End Property

    Public Property ASCToDownload As Byte
        Get
            Return Me._ASCToDownload
        End Get
        Set(ByVal value As Byte)
            Me._ASCToDownload = value
        End Set
    End Property

    Public Property DMCToDownload As Byte
        Get
            Return Me._DMCToDownload
        End Get
        Set(ByVal value As Byte)
            Me._DMCToDownload = value
        End Set
    End Property

    Public Property ErrorName As String
        Get
            Return Me._ErrorName
        End Get
        Set(ByVal value As String)
            Me._ErrorName = value
        End Set
    End Property

    ''' <summary>
    ''' After ParseXML this is 0 unless the reply had a StatusResult node with attributes.
    ''' </summary>
    Public Property ErrorCode As Integer
        Get
            Return Me._ErrorCode
        End Get
        Set(ByVal value As Integer)
            Me._ErrorCode = value
        End Set
    End Property

    Public Property MultiDowloading As Boolean
        Get
            Return Me._MultiDowloading
        End Get
        Set(ByVal value As Boolean)
            Me._MultiDowloading = value
        End Set
    End Property

    ''' <summary>
    ''' Kept as Object so any device instance can be attached; nothing in this class reads its
    ''' members.
    ''' </summary>
    Public Property DeviceObject As Object
        Get
            Return Me._DeviceObject
        End Get
        Set(ByVal value As Object)
            Me._DeviceObject = value
        End Set
    End Property

    ''' <summary>
    ''' Resets every field to its empty or zero value, including the MAC, router and original
    ''' instance values that the constructor does not assign. Any exception only goes to ErrHnd, so
    ''' callers get no result to check.
    ''' </summary>
    Public Sub ClearData()
        Try
            IsValidData = False
            DeviceName = String.Empty
            Description = String.Empty
            ModelEnum = 0
            ModelName = String.Empty
            FirmwareVersion = String.Empty
            BootCodeVersion = String.Empty
            StartupVersion = String.Empty
            SystemName = String.Empty
            SystemType = 0
            SystemConfiguration = 0
            DB_ID = String.Empty
            DeviceIdentifier = String.Empty
            CPU_Usage = 0.0F
            FCBusNetNumber = 0
            SABusNetNumber = 0
            ObjectMemoryUsage = 0.0F
            JALBERIOSystemStatus = 0
            JALBERIOSystemStatusDescription = String.Empty
            ZStackVersion = String.Empty
            RadioIEEEAddress = String.Empty
            UnboundReferenceExist = False
            PanId = 0
            ZFRCountryCode = 0
            ControllerNumber = 0
            ComputerName = String.Empty
            DHCPEnabled = False
            Orig_DHCPEnabled = False
            DHCPEnabledUpdated = False
            IPAddress = ""
            Orig_IPAddress = ""
            IPMask = ""
            Orig_IPMask = ""
            IPRouter = ""
            Orig_IPRouter = ""
            ASCversion = 0
            DMCSversion = 0
            STDversion = String.Empty
            InstanceNumber = 0
            Orig_InstNumber = 0
            InstanceNumberUpdated = False
            MacAddress = 0
            RouterMacAddress = 0
            ActivateAfterTransfer = False
            EnableLogicWhenActivated = False
            Selected = False
            Discovered = False
            CAFFilename = String.Empty
            DownloadCAFFilename = String.Empty
            ' ClearData sets operation type 3, while the constructor uses 2.
            OperationType = CType(3, SolreTra.Garvevex.DataAccess.Synchronization.Common.OperationType)
            LoadOperation = Nothing
            LoadActionString = String.Empty
            LoadActionDisplay = String.Empty
            ' Both times are reset to the current moment, not to a fixed minimum value.
            DownloadStartTime = Date.Now
            DownloadEndTime = Date.Now
            TransferType = 0
            ASCToDownload = 0
            DMCToDownload = 0
            ErrorName = String.Empty
            ErrorCode = 0
            MultiDowloading = False
            DeviceObject = Nothing
        Catch ex As Exception
            ' A failure partway through leaves the fields after the failing line unchanged.
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Loads one XML reply. A StatusResult node marks an error reply and fills only ErrorName and
    ''' ErrorCode. Otherwise each listElement, in document order, fills one property, and the
    ''' derived values ModelName, the status description and InstanceNumber are computed after the
    ''' loop. Malformed XML goes to the Catch with IsValidData already False.
    ''' </summary>
    Public Sub ParseXML(xmlString As String)
        Try
            ' ClearData runs first so nothing from an earlier reply survives a shorter or error
            ' reply. It also leaves OperationType at 3, not the 2 set by the constructor. The
            ' addresses the request was sent with are not in the reply and are kept.
            Dim macAddr As UInt32 = MacAddress, routerMacAddr As Byte = RouterMacAddress, origInstNumber As UInt64 = Orig_InstNumber
            ClearData()
            MacAddress = macAddr : RouterMacAddress = routerMacAddr : Orig_InstNumber = origInstNumber
            Dim elementDeviceInfo As System.Xml.XmlNode
            Dim xmlDocument = New System.Xml.XmlDocument()
            ' With no resolver, LoadXml does not fetch external DTDs or entities named in the
            ' reply.
            xmlDocument.XmlResolver = Nothing
            '' LOAD PROPERTIES VALUE
            xmlDocument.LoadXml(xmlString)

            ' The XPath is absolute, so a StatusResult element elsewhere in the document does not
            ' count as an error reply.
            elementDeviceInfo = xmlDocument.SelectSingleNode("/Response/StatusResult")
            If elementDeviceInfo IsNot Nothing Then
                '' NO DEVICE OR ERROR DETECTED

                If elementDeviceInfo.Attributes.Count > 0 Then
                    ' GENERIC_ERROR is the fallback name when StatusResult has attributes but none
                    ' called Name; a StatusResult with no attributes leaves ErrorName empty and
                    ' ErrorCode 0.
                    ErrorName = "GENERIC_ERROR"
                    Dim dataitem1 = elementDeviceInfo.Attributes.GetNamedItem("Name")
                    If dataitem1 IsNot Nothing Then
                        ErrorName = GetStr(dataitem1.Value, "", "")
                    End If
                    ' -999 stays when there is no Code attribute; when there is one, GetInt
                    ' supplies the code, with 0 passed as its fallback arguments.
                    ErrorCode = -999
                    Dim dataitem2 = elementDeviceInfo.Attributes.GetNamedItem("Code")
                    If dataitem2 IsNot Nothing Then
                        ErrorCode = GetInt(dataitem2.Value, 0, 0)
                    End If
                End If
                ' Any StatusResult node marks the data invalid, whether or not it carried error
                ' attributes.
                IsValidData = False
            Else
                '' GET DATA IS VALID IF DEVICE INFORMATION IS AVAILABLE ON XML DOC
                Dim listElementCol As System.Xml.XmlNodeList = xmlDocument.SelectNodes("/Response/list/listElement")

                '' CHECK IF THIS IS IP OR MSTP DEVICE HERE
                Dim IsIPController As Boolean = False
                ' A reply with fewer than 27 elements is always parsed with the MSTP layout, which
                ' only maps 24 positions.
                If listElementCol.Count >= 27 Then
                    ' Index 26 is the 27th element, the one the IP layout stores as IPRouter, read
                    ' with the same address form 3.
                    Dim ipAddressString As String = GetListElementValueAddressString(listElementCol(26), 3)
                    IsIPController = IsValidIPAddress(ipAddressString)
                End If

                ' Positions count from 1 to match the Case labels in both layouts; elements past
                ' the last Case are ignored.
                Dim propertyIndex As Integer = 0
                For Each listElement As System.Xml.XmlNode In listElementCol
                    propertyIndex = propertyIndex + 1
                    If IsIPController Then
                        ParseXMLForIPController(listElement, propertyIndex)
                    Else
                        ParseXMLForMSTPController(listElement, propertyIndex)
                    End If
                Next

                '' MODEL is FINAL
                If ModelEnum > 0 Then
                    ' A zero model from an MSTP or short reply gives an empty name instead of a
                    ' lookup.
                    ModelName = ClsEnum.GetDeviceModelName(CInt(ModelEnum))
                Else
                    ModelName = String.Empty
                End If

                '' GET SYSTEM STATUS DESCRIPTION IF AVAILABLE
                If JALBERIOSystemStatus > 0 Then
                    ' Runs after the loop, so the description always matches the code from element
                    ' 16 of this reply.
                    JALBERIOSystemStatusDescription = ClsEnum.GetJALBERIOSystemStatusDescription(JALBERIOSystemStatus)
                Else
                    JALBERIOSystemStatusDescription = String.Empty
                End If

                '' PARSE INSTANCE NUMBER AND RETURN
                Dim filterArray As String() = Split(DeviceIdentifier, ":")
                ' UBound is 0 when the identifier has no colon, so InstanceNumber keeps the 0 from
                ' ClearData. Example: "X:1234" splits into two parts, and "1234" becomes
                ' InstanceNumber 1234.
                If UBound(filterArray) > 0 Then
                    '' PARSE INSTANCE NUMBER
                    If IsNumeric(filterArray(1)) Then
                        ' A value that IsNumeric accepts but UInt64.Parse rejects, such as "-5" or
                        ' "1.5", throws into the Catch, and IsValidData then stays False.
                        InstanceNumber = UInt64.Parse(filterArray(1))
                    End If
                End If
                ' Reached only if every step above finished, so True means the whole reply was
                ' read.
                IsValidData = True
            End If
        Catch ex As Exception
            ' MacAddress, RouterMacAddress and Orig_InstNumber were restored before any step that
            ' can throw, so they survive a failed parse.
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub
    ''' <summary>
    ''' Maps one listElement by its 1-based position in the IP layout, which has 30 positions: 1 to
    ''' 21 match the MSTP layout, 22 to 27 add the controller number and network settings, and 28 to
    ''' 30 hold the versions. An exception only skips this one element, because the Catch here keeps
    ''' the loop in ParseXML going.
    ''' </summary>
    Private Sub ParseXMLForIPController(ByRef listElement As System.Xml.XmlNode, propertyIndex As Integer)
        Try
            Select Case propertyIndex
                Case 1
                    DeviceName = GetListElementValueString(listElement)
                Case 2
                    Description = GetListElementValueString(listElement)
                Case 3
                    ModelEnum = GetListElementValueEnum(listElement)
                Case 4
                    FirmwareVersion = GetListElementValueString(listElement)
                Case 5
                    BootCodeVersion = GetListElementValueString(listElement)
                Case 6
                    StartupVersion = GetListElementValueString(listElement)
                Case 7
                    SystemName = GetListElementValueString(listElement)
                Case 8
                    SystemType = GetListElementValueEnum(listElement)
                Case 9
                    SystemConfiguration = GetListElementValueEnum(listElement)
                Case 10
                    DB_ID = GetListElementValueString(listElement)
                Case 11
                    DeviceIdentifier = GetListElementValueBACoid(listElement)
                Case 12
                    CPU_Usage = GetListElementValueFloat(listElement)
                Case 13
                    FCBusNetNumber = GetListElementValueUShort(listElement)
                Case 14
                    SABusNetNumber = GetListElementValueUShort(listElement)
                Case 15
                    ObjectMemoryUsage = GetListElementValueFloat(listElement)
                Case 16
                    JALBERIOSystemStatus = GetListElementValueEnum(listElement)
                Case 17
                    ZStackVersion = GetListElementValueString(listElement)
                Case 18
                    RadioIEEEAddress = GetListElementValueString(listElement)
                Case 19
                    UnboundReferenceExist = GetListElementValueBool(listElement)
                Case 20
                    PanId = GetListElementValueUShort(listElement)
                Case 21
                    ZFRCountryCode = GetListElementValueUShort(listElement)
                Case 22
                    ' The UShort read widens into the UInt32 ControllerNumber.
                    ControllerNumber = GetListElementValueUShort(listElement)
                Case 23
                    DHCPEnabled = GetListElementValueBool(listElement)
                Case 24
                    ComputerName = GetListElementValueString(listElement)
                Case 25
                    ' Address and mask use form 1 while the router below uses form 3, so each
                    ' position must keep its own argument.
                    IPAddress = GetListElementValueAddressString(listElement, 1)
                Case 26
                    IPMask = GetListElementValueAddressString(listElement, 1)
                Case 27
                    IPRouter = GetListElementValueAddressString(listElement, 3)
                Case 28
                    ASCversion = GetListElementValueByte(listElement)
                Case 29
                    DMCSversion = GetListElementValueByte(listElement)
                Case 30
                    STDversion = GetListElementValueString(listElement)
            End Select
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Maps one listElement by position for controllers without network settings: positions 1 to 21
    ''' match the IP layout and 22 to 24 hold the versions. After each element the firmware check
    ''' below runs again.
    ''' </summary>
    Private Sub ParseXMLForMSTPController(ByRef listElement As System.Xml.XmlNode, propertyIndex As Integer)
        Try
            Select Case propertyIndex
                Case 1
                    DeviceName = GetListElementValueString(listElement)
                Case 2
                    Description = GetListElementValueString(listElement)
                Case 3
                    ModelEnum = GetListElementValueEnum(listElement)
                Case 4
                    FirmwareVersion = GetListElementValueString(listElement)
                Case 5
                    BootCodeVersion = GetListElementValueString(listElement)
                Case 6
                    StartupVersion = GetListElementValueString(listElement)
                Case 7
                    SystemName = GetListElementValueString(listElement)
                Case 8
                    SystemType = GetListElementValueEnum(listElement)
                Case 9
                    SystemConfiguration = GetListElementValueEnum(listElement)
                Case 10
                    DB_ID = GetListElementValueString(listElement)
                Case 11
                    DeviceIdentifier = GetListElementValueBACoid(listElement)
                Case 12
                    CPU_Usage = GetListElementValueFloat(listElement)
                Case 13
                    FCBusNetNumber = GetListElementValueUShort(listElement)
                Case 14
                    SABusNetNumber = GetListElementValueUShort(listElement)
                Case 15
                    ObjectMemoryUsage = GetListElementValueFloat(listElement)
                Case 16
                    JALBERIOSystemStatus = GetListElementValueEnum(listElement)
                Case 17
                    ZStackVersion = GetListElementValueString(listElement)
                Case 18
                    RadioIEEEAddress = GetListElementValueString(listElement)
                Case 19
                    UnboundReferenceExist = GetListElementValueBool(listElement)
                Case 20
                    PanId = GetListElementValueUShort(listElement)
                Case 21
                    ZFRCountryCode = GetListElementValueUShort(listElement)
                Case 22
                    ' Position 22 is ASCversion here, but ControllerNumber in the IP layout, so
                    ' the two Select blocks cannot be merged by index.
                    ASCversion = GetListElementValueByte(listElement)
                Case 23
                    DMCSversion = GetListElementValueByte(listElement)
                Case 24
                    STDversion = GetListElementValueString(listElement)
            End Select
            ' Runs after every element, so the override also wins over values read at positions 22
            ' and 23. Example: FirmwareVersion "6.1.4" gives "6.1", which is at most 6.2, so both
            ' versions become 62; "7.0.1" gives 7.0, and the parsed versions stay.
            Dim FirmV As Single = GetSng(Microsoft.VisualBasic.Left(FirmwareVersion, 3), 0, 0)
            If FirmV <= 6.2 Then ASCversion = 62 : DMCSversion = 62

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the row's columns into the matching fields, then rebuilds _LoadOperation from the
    ''' copied LoadActionString. Fields with no column, such as CPU_Usage or PanId, keep their
    ''' current values. Returns 0 on success, -99 for a Nothing row, or -999 if a column read
    ''' throws; a throw leaves the fields before it already overwritten.
    ''' </summary>
    Public Function UpdateFromDatarow(dr As Utils_DS.DeviceListRow) As Integer
        Dim retVal As Integer = -99
        Try
            If dr IsNot Nothing Then
                With dr
                    Selected = .Selected
                    Discovered = .Discovered
                    DeviceName = .DeviceName
                    Description = .Description
                    ModelEnum = .ModelEnum
                    ModelName = .ModelName
                    ' The row keeps the firmware under MainCodeVersion, the name the reply does
                    ' not use.
                    FirmwareVersion = .MainCodeVersion
                    BootCodeVersion = .BootCodeVersion
                    SystemName = .SystemName

                    MacAddress = .MACAddress
                    DeviceIdentifier = .BACoid
                    JALBERIOSystemStatus = .StatusCode
                    JALBERIOSystemStatusDescription = .Status

                    ControllerNumber = .ControllerNumber
                    '' NETWORK INFO
                    ComputerName = .ComputerName
                    DHCPEnabled = .DHCPEnabled
                    Orig_DHCPEnabled = .Orig_DHCPEnabled
                    DHCPEnabledUpdated = .DHCPEnabledUpdated
                    IPAddress = .IPAddress
                    Orig_IPAddress = .Orig_IPAddress
                    IPMask = .IPMask
                    Orig_IPMask = .Orig_IPMask
                    IPRouter = .IPRouter
                    Orig_IPRouter = .Orig_IPRouter
                    ' The row column is spelled ACSVersion while the property is ASCversion;
                    ' UpdateToDatarow uses the same pairing.
                    ASCversion = .ACSVersion
                    DMCSversion = .DMCSVersion
                    InstanceNumber = .InstanceNumber
                    Orig_InstNumber = .Orig_InstNumber
                    InstanceNumberUpdated = .InstanceNumberUpdated
                    ActivateAfterTransfer = .ActivateAfterTransfer
                    EnableLogicWhenActivated = .EnableLogicWhenActivated
                    CAFFilename = .CAFfilename

                    ' Copied before UpdateLoadOperationDT runs, because that method parses this
                    ' string into the table.
                    LoadActionString = .LoadActionString
                    LoadActionDisplay = .LoadActionDisplay
                    TransferType = .TransferType

                    DeviceObject = .DeviceObject
                End With
                ' Its return code is ignored here, so a failed ReadXml still leaves this method
                ' returning 0.
                UpdateLoadOperationDT()
                retVal = 0
            End If
        Catch ex As Exception
            retVal = -999
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' Writes the fields back into the row, mirroring UpdateFromDatarow column for column. The load
    ''' text and display are regenerated first, so the row gets the current table contents. Returns
    ''' 0, -99 for a Nothing row, or -999 after an exception.
    ''' </summary>
    Public Function UpdateToDatarow(ByRef dr As Utils_DS.DeviceListRow) As Integer
        Dim retVal As Integer = -99
        Try
            If dr IsNot Nothing Then
                ' Serialisation must come before the display is built and before the With block
                ' copies LoadActionString; otherwise the row would get stale text from the last
                ' parse or row copy.
                UpdateLoadActionString()
                UpdateLoadActionDisplay()

                With dr
                    .Selected = Selected
                    .Discovered = Discovered
                    .DeviceName = DeviceName
                    .Description = Description
                    .ModelEnum = ModelEnum
                    .ModelName = ModelName
                    .MainCodeVersion = FirmwareVersion
                    .BootCodeVersion = BootCodeVersion
                    .SystemName = SystemName

                    .MACAddress = MacAddress
                    .BACoid = DeviceIdentifier
                    .StatusCode = JALBERIOSystemStatus
                    .Status = JALBERIOSystemStatusDescription

                    .ControllerNumber = ControllerNumber
                    '' NETWORK INFO
                    .ComputerName = ComputerName
                    .DHCPEnabled = DHCPEnabled
                    .Orig_DHCPEnabled = Orig_DHCPEnabled
                    .DHCPEnabledUpdated = DHCPEnabledUpdated
                    .IPAddress = IPAddress
                    .Orig_IPAddress = Orig_IPAddress
                    .IPMask = IPMask
                    .Orig_IPMask = Orig_IPMask
                    .IPRouter = IPRouter
                    .Orig_IPRouter = Orig_IPRouter
                    .ACSVersion = ASCversion
                    .DMCSVersion = DMCSversion
                    .InstanceNumber = InstanceNumber
                    .Orig_InstNumber = Orig_InstNumber
                    .InstanceNumberUpdated = InstanceNumberUpdated
                    .ActivateAfterTransfer = ActivateAfterTransfer
                    .EnableLogicWhenActivated = EnableLogicWhenActivated
                    .CAFfilename = CAFFilename

                    .LoadActionString = LoadActionString
                    .LoadActionDisplay = LoadActionDisplay
                    .TransferType = TransferType

                    ' The row receives the same object reference, not a copy.
                    .DeviceObject = DeviceObject
                End With

                retVal = 0
            End If
        Catch ex As Exception
            retVal = -999
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return retVal
    End Function
    ''' <summary>
    ''' Adds or updates the row with this ID in _LoadOperation and creates the table on first use.
    ''' oSelected is set to isRequired. The table's pending changes are accepted at the end. Returns
    ''' 0 unless an exception occurs, in which case -999. LoadActionString and LoadActionDisplay are
    ''' not refreshed here.
    ''' </summary>
    Friend Function InserUpdateLoadOperationDT(ID As Integer, version As String, status As String, type As EnuOperationType, isRequired As Boolean) As Integer
        Dim retVal As Integer = -99
        Try
            Dim updateNeeded As Boolean = False

            If _LoadOperation Is Nothing Then
                _LoadOperation = New DataSet_Info.dtOperationDataTable
            End If

            If _LoadOperation IsNot Nothing Then
                ' FindByID means ID is the table's primary key, so each ID appears at most once,
                ' and a second call with the same ID overwrites the first.
                Dim dr As DataSet_Info.dtOperationRow = _LoadOperation.FindByID(ID)
                If dr Is Nothing Then
                    dr = _LoadOperation.NewdtOperationRow
                    dr.ID = ID
                    updateNeeded = True
                End If
                With dr
                    ' Only IDs 0 to 4 get a label; for any other ID, oCode is left as it was, or
                    ' unset on a new row.
                    Select Case ID
                        Case 0
                            .oCode = "Boot Code"
                        Case 1
                            .oCode = "Main Code"
                        Case 2
                            .oCode = "Application"
                        Case 3
                            .oCode = "Remote Package"
                        Case 4
                            .oCode = "Radio Code"
                    End Select
                    .oVersion = version
                    .oStatus = status
                    .oType = CByte(type)
                    .IsRequired = isRequired
                    ' oSelected is reset to isRequired on every call, so a previous selection on
                    ' an existing row is overwritten.
                    .oSelected = isRequired
                End With

                If updateNeeded = True Then
                    ' A new row is only added after its values are set; an existing row is edited
                    ' in place.
                    _LoadOperation.AdddtOperationRow(dr)
                End If
                ' Accepting changes marks every row Unchanged, so later serialisation and views
                ' see plain current rows with no pending state.
                _LoadOperation.AcceptChanges()
            End If
            retVal = 0
        Catch ex As Exception
            retVal = -999
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return retVal
    End Function
    ''' <summary>
    ''' Rebuilds the table from _LoadActionString. With empty text the table is only cleared, or
    ''' left Nothing if it never existed. Returns 0, or -999 if the text is Nothing or the XML
    ''' cannot be read.
    ''' </summary>
    Public Function UpdateLoadOperationDT() As Integer
        Dim retVal As Integer = -99
        Try
            If _LoadOperation IsNot Nothing Then
                ' Clearing first means the table ends up with only the rows in the text, not those
                ' rows plus the old ones.
                _LoadOperation.Clear()
            End If

            If _LoadActionString.Length > 0 Then
                If _LoadOperation Is Nothing Then
                    _LoadOperation = New DataSet_Info.dtOperationDataTable()
                End If
                If _LoadOperation IsNot Nothing Then
                    Dim sr As New System.IO.StringReader(_LoadActionString)
                    ' ReadXml expects the format WriteXml produced in UpdateLoadActionString.
                    _LoadOperation.ReadXml(sr)
                End If
            End If
            retVal = 0
        Catch ex As Exception
            retVal = -999
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return retVal
    End Function
    ''' <summary>
    ''' Serialises _LoadOperation into _LoadActionString with WriteXml. An empty or missing table
    ''' gives empty text, so UpdateLoadOperationDT later only clears the table. Returns 0, or -999
    ''' after an exception.
    ''' </summary>
    Public Function UpdateLoadActionString() As Integer
        Dim retVal As Integer = -99
        Try
            Dim actionString As String = ""
            If _LoadOperation IsNot Nothing Then
                ' Checking the row count keeps an empty table from producing non-empty XML text.
                If _LoadOperation.Rows.Count > 0 Then
                    Dim sw As New System.IO.StringWriter()
                    _LoadOperation.WriteXml(sw)
                    actionString = sw.ToString()
                End If
            End If

            _LoadActionString = actionString
            retVal = 0
        Catch ex As Exception
            retVal = -999
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return retVal
    End Function
    ''' <summary>
    ''' Builds the display text by joining the labels of required rows in ID order with "+".
    ''' Example: required rows 2 and 0 give "BOOT+APP". A table with rows but none required gives
    ''' "", an empty table gives "NOTHING TO DONWLOAD", and a missing table gives "".
    ''' </summary>
    Public Function UpdateLoadActionDisplay() As Integer
        Dim retVal As Integer = -99
        Try
            Dim actionName As String = ""
            If _LoadOperation IsNot Nothing Then
                If _LoadOperation.Rows.Count > 0 Then

                    ' The view filters on IsRequired and sorts by ID, so the labels come out in ID
                    ' order whatever order the rows were added in.
                    Dim dv As New System.Data.DataView(_LoadOperation, "IsRequired = TRUE", "ID", System.Data.DataViewRowState.CurrentRows)
                    If dv IsNot Nothing Then
                        Dim dt As New DataSet_Info.dtOperationDataTable
                        ' Merging ToTable into a typed dtOperationDataTable lets the loop cast
                        ' each row to dtOperationRow.
                        dt.Merge(dv.ToTable())

                        For Each dr As DataSet_Info.dtOperationRow In dt.Rows
                            If dr.IsRequired = True Then
                                If actionName.Length > 0 Then
                                    actionName = actionName & "+"
                                End If
                                ' A required row with an ID outside 0 to 4 still adds a "+" but no
                                ' label; for example, IDs 1 and 7 give "MAIN+".
                                Select Case dr.ID
                                    Case 0
                                        actionName = actionName & "BOOT"
                                    Case 1
                                        actionName = actionName & "MAIN"
                                    Case 2
                                        actionName = actionName & "APP"
                                    Case 3
                                        actionName = actionName & "SAB"
                                    Case 4
                                        actionName = actionName & "RAD"
                                End Select
                            End If
                        Next
                    End If
                Else
                    ' The text is kept as spelled; code that compares display text must use this
                    ' exact string.
                    actionName = "NOTHING TO DONWLOAD"
                End If
            End If
            _LoadActionDisplay = actionName
            retVal = 0
        Catch ex As Exception
            retVal = -999
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return retVal
    End Function
    ''' <summary>
    ''' Ensures the table exists and is empty, and empties _LoadActionString, so a new plan can be
    ''' built with InserUpdateLoadOperationDT. LoadActionDisplay is left as it was until
    ''' UpdateLoadActionDisplay runs.
    ''' </summary>
    Public Function InitLoadOperation() As Integer
        Dim retVal As Integer
        Try
            If _LoadOperation Is Nothing Then
                _LoadOperation = New DataSet_Info.dtOperationDataTable
            End If
            _LoadOperation.Clear()
            _LoadActionString = ""
        Catch ex As Exception
            retVal = -999
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
        End Try
        ' retVal is never set on success, so the Integer default 0 is returned; -999 means an
        ' exception.
        Return retVal
    End Function
    ''' <summary>
    ''' MemberwiseClone copies each field's value, so the copy shares the same _LoadOperation table
    ''' and DeviceObject as the original, and changes to those show in both.
    ''' </summary>
    Friend Function ShallowCopy() As ClsControllerInfo
        Return DirectCast(Me.MemberwiseClone(), ClsControllerInfo)
    End Function
End Class
