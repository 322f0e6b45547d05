Imports System.Runtime.InteropServices
''' <summary>
''' The Guid is this interface's fixed COM identity, so changing it or any member signature breaks
''' COM callers already built against it. InterfaceIsIDispatch exposes members only by late binding
''' through IDispatch, not through an early-bound vtable.
''' </summary>
<ComVisible(True), Guid("D54CD13F-37FA-4a14-8534-00D8F765F07C"), _
 InterfaceType(ComInterfaceType.InterfaceIsIDispatch)> _
Public Interface IswDeviceAccess
    ''' <summary>
    ''' ProcessStatusResult takes Reply ByRef, so the implementation can write a new string into the
    ''' caller's variable as well as return one, and a late-bound caller sees that write only if it
    ''' passed a variable rather than a literal.
    ''' </summary>
    <ComVisible(True)> _
    Function ProcessStatusResult(ByRef Reply As String) As String
    ''' <summary>
    ''' The port and baud rate arrive as strings, like every other connection argument, so any
    ''' numeric conversion is left to the implementation.
    ''' </summary>
    <ComVisible(True)> _
    Function ConnectToBlueTooth(ByRef ConnectionType As String, ByRef ComPort As String, ByRef BaudRate As String) As String
    <ComVisible(True)> _
    Function ConnectToEthernet(ByRef ConnectionType As String, ByRef NAEName As String, ByRef Trunk As String) As String
    ''' <summary>
    ''' Disconnect returns Object, which crosses COM as a Variant, so a caller may receive any type
    ''' or Nothing and cannot rely on a particular one.
    ''' </summary>
    <ComVisible(True)> _
        Function Disconnect() As Object
    ''' <summary>
    ''' GetConnectionStatus and GetConnectionError return Short, which COM carries as a 16-bit
    ''' VT_I2, so widening either to Integer changes the type late-bound callers receive.
    ''' </summary>
    <ComVisible(True)> _
    Function GetConnectionStatus() As Short
    <ComVisible(True)> _
    Function GetConnectionError() As Short
    <ComVisible(True)> _
    Function SendCommand(ByRef Reference As String, ByRef CmdID As String, ByRef parm_empty As Boolean, ByRef types As String(), ByRef Values As String()) As String
    <ComVisible(True)> _
    Function DownloadBootCode(ByRef ProductCode As String(), ByRef MACAddress As String(), ByRef DeviceName As String(), ByRef RouterMACNumber As String()) As String
    <ComVisible(True)> _
    Function DownloadMainCode(ByRef ProductCode As String(), ByRef MACAddress As String(), ByRef DeviceName As String(), ByRef RouterMACNumber As String()) As String
    ''' <summary>
    ''' The parameters are one Boolean followed by ten String arrays, all ByRef, and IDispatch
    ''' callers pass them by position, so inserting a parameter anywhere shifts every later
    ''' argument.
    ''' </summary>
    <ComVisible(True)> _
    Function DownloadObject(ByRef ObjectOnly As Boolean, _
                            ByRef ProductCode As String(), _
                            ByRef MACAddress As String(), _
                            ByRef DeviceName As String(), _
                            ByRef RouterMacAddress As String(), _
                            ByRef FECFile As String(), ByRef ParameterFile As String(), ByRef FCnet As String(), ByRef SAnet As String(), ByRef SAbaud As String(), ByRef Instance As String()) As String
    <ComVisible(True)> _
    Function UploadObjects(ByRef ProductCode As String(), ByRef MACAddress As String(), ByRef FECFile As String(), ByRef RouterMACNumber As String()) As String
    <ComVisible(True)> _
    Function CancelDownload() As Object
    ''' <summary>
    ''' Every array is ByRef, so the implementation may assign new arrays to dataType, value1,
    ''' value2 and Status, and the caller then receives them in its own variables.
    ''' </summary>
    <ComVisible(True)> _
    Function ReadAttributes(ByRef References As String(), ByRef attributes As String(), ByRef dataType As String(), ByRef value1 As String(), ByRef value2 As String(), ByRef Status As String()) As String
    <ComVisible(True)> _
    Function ReadAttributesRawXML(ByRef References As String(), ByRef attributes As String()) As String
    <ComVisible(True)> _
    Function WriteAttributes(ByRef References As String(), ByRef types As String(), ByRef attributes As String(), ByRef vals As String(), ByRef vals2 As String()) As String
    ''' <summary>
    ''' GetEnumValues is a Sub, so its only results are what it writes into the ByRef Enumid and
    ''' EnumText arrays; EnumText() As String declares the same array type as String().
    ''' </summary>
    <ComVisible(True)> _
    Sub GetEnumValues(ByRef EnumSetID As Integer, ByRef Enumid As String(), ByRef EnumText() As String)
    <ComVisible(True)> _
    Function GetControllerInfo(ByRef Reference As String, ByRef routeAddress As String) As String
    <ComVisible(True)> _
    Function StartDeviceDiscovery() As String
    <ComVisible(True)> _
    Function CancelDiscovery() As String
    <ComVisible(True)> _
    Function GetDiscoveryList() As String
    <ComVisible(True)> _
    Function GetSupervisorList() As String
    ''' <summary>
    ''' CreateParameterFile also returns nothing, so callers learn its outcome only through its
    ''' ByRef arguments or a raised error.
    ''' </summary>
    <ComVisible(True)> _
    Sub CreateParameterFile(ByRef File As String, ByRef References As String(), ByRef types As String(), ByRef attributes As String(), ByRef vals As String(), ByRef vals2 As String())
    <ComVisible(True)> _
    Function GetEnableDownloadBootCodeFlag() As Boolean
    ''' <summary>
    ''' StatusType is the only Short argument, and the six String arrays after it are all ByRef, so
    ''' each one can be written back to the caller.
    ''' </summary>
    <ComVisible(True)> _
    Sub GetLoadCommandStatus(ByRef StatusType As Short, ByRef MACAddress As String(), ByRef RouterMACAddr As String(), ByRef Progress As String(), ByRef StatusMessage As String(), ByRef CommandState As String(), ByRef OperationType As String())

    <ComVisible(True)> _
    Sub StartDataAccess()

    ''' <summary>
    ''' The property is neither ReadOnly nor WriteOnly and holds an Object, so a COM client sees a
    ''' Variant property it can both read and assign.
    ''' </summary>
    <ComVisible(True)> _
    Property JALBERIO_DA_Bridge() As Object

    ''' <summary>
    ''' DeviceAddress, DeviceBacoid and DeviceLocalization are Integer, marshalled as a 32-bit
    ''' VT_I4, while every other argument is a String.
    ''' </summary>
    <ComVisible(True)> _
    Function BertInterface(ByRef File As String, ByRef SystemName As String, ByRef SystemType As String, ByRef SystemConf As String, ByRef SystemUnits As String, ByRef Doc As String, ByRef DeviceLibId As String, ByRef DeviceName As String, ByRef DeviceAddress As Integer, ByRef DeviceBacoid As Integer, ByRef DeviceLocalization As Integer, ByRef NameAddressList As String) As String
    
    <ComVisible(True)> _
    Function GetCCTVersion() As String

    <ComVisible(True)> _
    Function BertSignalPreferences(ByRef type As String, ByRef SignalPreferences As String) As String

    <ComVisible(True)> _
    Function ConnectToZigBee(ByRef ConnectionType As String, ByRef PanId As String) As String

    <ComVisible(True)> _
    Function DownloadZigBeeMainCode(ByRef ProductCode As String(), ByRef MACAddress As String(), ByRef DeviceName As String(), ByRef RouterMACNumber As String(), ByRef PanId As String()) As String

    <ComVisible(True)> _
    Function DownloadZigBeeObject(ByRef ObjectOnly As Boolean, ByRef ProductCode As String(), ByRef MACAddress As String(), ByRef DeviceName As String(), ByRef RouterMacAddress As String(), ByRef FECFile As String(), ByRef ParameterFile As String(), ByRef FCnet As String(), ByRef SAnet As String(), ByRef SAbaud As String(), ByRef Instance As String(), ByRef PanId As String()) As String

    <ComVisible(True)> _
    Function GetSetPropIds(ByRef ClassId As String, ByRef AttrId As String) As String

    <ComVisible(True)> _
    Function ConnectToEthernetWithLogin(ByRef ConnectionType As String, ByRef NAEName As String, ByRef Trunk As String, ByRef Username As String, ByRef Password As String, ByRef CommHost As String, ByRef CommPort As String) As String

    <ComVisible(True)> _
    Function GetInstalledPackages() As String

    ''' <summary>
    ''' GetModules returns an Integer and also takes four ByRef String arrays that the
    ''' implementation can fill, with IncludeCsiCso passed as a ByRef Boolean next to CafFile.
    ''' </summary>
    <ComVisible(True)> _
    Function GetModules(ByRef CafFile As String, ByRef IncludeCsiCso As Boolean, ByRef ModuleName As String(), ByRef ID As String(), ByRef Reference As String(), ByRef Classid As String()) As Integer

    <ComVisible(True)> _
    Function GetElements(ByRef CafFile As String, ByRef ModuleReference As String, ByRef ModuleClassID As String, ByRef ElementName As String(), ByRef ID As String(), ByRef Reference As String(), ByRef Classid As String(), ByRef BacNetObjectID As String()) As Integer

    <ComVisible(True)> _
    Sub GetHardwareObjects(ByRef CafFile As String, ByRef ObjectNames As String(), ByRef ObjectDescriptions As String(), ByRef ObjectIDs As String(), ByRef ObjectReferences As String(), ByRef ObjectClassIDs As String(), ByRef SlotNumbers As String())

    ''' <summary>
    ''' The last three parameters are Optional ByRef with declared defaults, so a late-bound caller
    ''' may omit them, but anything written to an omitted argument does not reach it.
    ''' </summary>
    <ComVisible(True)> _
    Sub GetObjectInfo(ByRef CafFile As String, ByRef Reference As String, Optional ByRef ObjectID As String = "", Optional ByRef Classid As String = "", Optional ByRef BacNetClassID As String = "")

    ''' <summary>
    ''' GetReferences returns a String array, which COM marshals as a SAFEARRAY of BSTR, and
    ''' ParentReference may be omitted, in which case its declared default is used.
    ''' </summary>
    <ComVisible(True)> _
    Function GetReferences(ByRef CafFile As String, ByRef InputType As Integer, ByRef InputString As String, Optional ByRef ParentReference As String = "") As String()

    <ComVisible(True)> _
    Function GetSAIOMInfo(ByRef CafFile As String, ByRef ProductCode As String(), ByRef MACAddress As String(), ByRef Reference As String()) As Boolean

    <ComVisible(True)> _
    Function GetSANetStatInfo(ByRef CafFile As String, ByRef MACAddress As String(), ByRef Reference As String()) As Boolean

    <ComVisible(True)> _
    Function GetProductCode(ByRef CafFile As String) As String

    ''' <summary>
    ''' As in GetObjectInfo, the last three arguments are Optional ByRef, so a caller that omits
    ''' them gets no values back in them.
    ''' </summary>
    <ComVisible(True)> _
    Sub GetPropertyInfo(ByRef CafFile As String, ByRef Reference As String, ByRef ID As String, Optional ByRef DataType As String = "", Optional ByRef EnumSet As String = "", Optional ByRef Value As String = "")

    ''' <summary>
    ''' CheckHardwareMapping takes only CafFile and returns a Boolean, which COM carries as
    ''' VARIANT_BOOL.
    ''' </summary>
    <ComVisible(True)> _
    Function CheckHardwareMapping(ByRef CafFile As String) As Boolean

End Interface
