Option Strict Off
Option Explicit On

Partial Public Class Utils_DS
    Inherits Global.System.Data.DataSet
    
    Partial Public Class DeviceListDataTable
        Inherits Global.System.Data.TypedTableBase(Of DeviceListRow)
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property DMCSVersionColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnDMCSVersion
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property RouterMACAddressColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnRouterMACAddress
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property SystemNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSystemName
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property ModelEnumColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnModelEnum
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property DescriptionColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnDescription
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property BACoidColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnBACoid
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property ActivateAfterTransferColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnActivateAfterTransfer
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property EnableLogicWhenActivatedColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnEnableLogicWhenActivated
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property LoadActionStringColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnLoadActionString
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property Orig_InstNumberColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnOrig_InstNumber
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property DownloadStatusColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnDownloadStatus
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property ForceBootDownloadColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnForceBootDownload
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property ForceMainDownloadColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnForceMainDownload
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property DownloadStartTimeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnDownloadStartTime
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property DownloadEndTimeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnDownloadEndTime
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property TransferTypeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnTransferType
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property ACSToDownloadColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnACSToDownload
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property DMCToDownloadColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnDMCToDownload
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property BootDownloadLockedColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnBootDownloadLocked
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property MainDownloadLockedColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnMainDownloadLocked
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property DeviceObjectColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnDeviceObject
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property Orig_DHCPEnabledColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnOrig_DHCPEnabled
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property Orig_IPAddressColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnOrig_IPAddress
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property Orig_IPMaskColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnOrig_IPMask
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property Orig_IPRouterColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnOrig_IPRouter
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property InstanceNumberUpdatedColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnInstanceNumberUpdated
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property DHCPEnabledUpdatedColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnDHCPEnabledUpdated
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property ControllerInfoRetrievedColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnControllerInfoRetrieved
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property ObjectReferenceColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnObjectReference
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property CmdActionColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnCmdAction
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property StatusCodeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnStatusCode
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public ReadOnly Property AttemptColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnAttempt
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0"),  _
         Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Default ReadOnly Property Item(ByVal index As Integer) As DeviceListRow
            Get
                Return CType(Me.Rows(index),DeviceListRow)
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Overloads Sub AddDeviceListRow(ByVal row As DeviceListRow)
            Me.Rows.Add(row)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Overloads Function AddDeviceListRow(ByVal RowIndex As Integer, ByVal Selected As Boolean, ByVal Discovered As Boolean, ByVal DeviceName As String, ByVal ModelName As String, ByVal MainCodeVersion As String, ByVal BootCodeVersion As String, ByVal MACAddress As UInteger, ByVal InstanceNumber As ULong, ByVal ControllerNumber As UInteger, ByVal DHCPEnabled As Boolean, ByVal IPAddress As String, ByVal IPMask As String, ByVal IPRouter As String, ByVal CAFfilename As String, ByVal ParamsTemplate As String, ByVal Status As String, ByVal ComputerName As String, ByVal ProcessStatus As Short, ByVal LoadActionDisplay As String, ByVal ACSVersion As Byte, ByVal DMCSVersion As Byte, ByVal RouterMACAddress As Byte, ByVal SystemName As String, ByVal ModelEnum As UInteger, ByVal Description As String, ByVal BACoid As String, ByVal ActivateAfterTransfer As Boolean, ByVal EnableLogicWhenActivated As Boolean, ByVal LoadActionString As String, ByVal Orig_InstNumber As ULong, ByVal DownloadStatus As String, ByVal ForceBootDownload As Boolean, ByVal ForceMainDownload As Boolean, ByVal DownloadStartTime As Date, ByVal DownloadEndTime As Date, ByVal TransferType As Byte, ByVal ACSToDownload As Byte, ByVal DMCToDownload As Byte, ByVal BootDownloadLocked As Boolean, ByVal MainDownloadLocked As Boolean, ByVal DeviceObject As Object, ByVal Orig_DHCPEnabled As Boolean, ByVal Orig_IPAddress As String, ByVal Orig_IPMask As String, ByVal Orig_IPRouter As String, ByVal InstanceNumberUpdated As Boolean, ByVal DHCPEnabledUpdated As Boolean, ByVal ControllerInfoRetrieved As Boolean, ByVal ObjectReference As Object, ByVal CmdAction As Integer, ByVal StatusCode As UShort, ByVal Attempt As Integer) As DeviceListRow
            Dim rowDeviceListRow As DeviceListRow = CType(Me.NewRow,DeviceListRow)
            Dim columnValuesArray() As Object = New Object() {RowIndex, Selected, Discovered, DeviceName, ModelName, MainCodeVersion, BootCodeVersion, MACAddress, InstanceNumber, ControllerNumber, DHCPEnabled, IPAddress, IPMask, IPRouter, CAFfilename, ParamsTemplate, Status, ComputerName, ProcessStatus, LoadActionDisplay, ACSVersion, DMCSVersion, RouterMACAddress, SystemName, ModelEnum, Description, BACoid, ActivateAfterTransfer, EnableLogicWhenActivated, LoadActionString, Orig_InstNumber, DownloadStatus, ForceBootDownload, ForceMainDownload, DownloadStartTime, DownloadEndTime, TransferType, ACSToDownload, DMCToDownload, BootDownloadLocked, MainDownloadLocked, DeviceObject, Orig_DHCPEnabled, Orig_IPAddress, Orig_IPMask, Orig_IPRouter, InstanceNumberUpdated, DHCPEnabledUpdated, ControllerInfoRetrieved, ObjectReference, CmdAction, StatusCode, Attempt}
            rowDeviceListRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowDeviceListRow)
            Return rowDeviceListRow
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As DeviceListDataTable = CType(MyBase.Clone,DeviceListDataTable)
            cln.InitVars
            Return cln
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New DeviceListDataTable()
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")>  _
        Friend Sub InitVars()
            Me.columnRowIndex = MyBase.Columns("RowIndex")
            Me.columnSelected = MyBase.Columns("Selected")
            Me.columnDiscovered = MyBase.Columns("Discovered")
            Me.columnDeviceName = MyBase.Columns("DeviceName")
            Me.columnModelName = MyBase.Columns("ModelName")
            Me.columnMainCodeVersion = MyBase.Columns("MainCodeVersion")
            Me.columnBootCodeVersion = MyBase.Columns("BootCodeVersion")
            Me.columnMACAddress = MyBase.Columns("MACAddress")
            Me.columnInstanceNumber = MyBase.Columns("InstanceNumber")
            Me.columnControllerNumber = MyBase.Columns("ControllerNumber")
            Me.columnDHCPEnabled = MyBase.Columns("DHCPEnabled")
            Me.columnIPAddress = MyBase.Columns("IPAddress")
            Me.columnIPMask = MyBase.Columns("IPMask")
            Me.columnIPRouter = MyBase.Columns("IPRouter")
            Me.columnCAFfilename = MyBase.Columns("CAFfilename")
            Me.columnParamsTemplate = MyBase.Columns("ParamsTemplate")
            Me.columnStatus = MyBase.Columns("Status")
            Me.columnComputerName = MyBase.Columns("ComputerName")
            Me.columnProcessStatus = MyBase.Columns("ProcessStatus")
            Me.columnLoadActionDisplay = MyBase.Columns("LoadActionDisplay")
            Me.columnACSVersion = MyBase.Columns("ACSVersion")
            Me.columnDMCSVersion = MyBase.Columns("DMCSVersion")
            Me.columnRouterMACAddress = MyBase.Columns("RouterMACAddress")
            Me.columnSystemName = MyBase.Columns("SystemName")
            Me.columnModelEnum = MyBase.Columns("ModelEnum")
            Me.columnDescription = MyBase.Columns("Description")
            Me.columnBACoid = MyBase.Columns("BACoid")
            Me.columnActivateAfterTransfer = MyBase.Columns("ActivateAfterTransfer")
            Me.columnEnableLogicWhenActivated = MyBase.Columns("EnableLogicWhenActivated")
            Me.columnLoadActionString = MyBase.Columns("LoadActionString")
            Me.columnOrig_InstNumber = MyBase.Columns("Orig_InstNumber")
            Me.columnDownloadStatus = MyBase.Columns("DownloadStatus")
            Me.columnForceBootDownload = MyBase.Columns("ForceBootDownload")
            Me.columnForceMainDownload = MyBase.Columns("ForceMainDownload")
            Me.columnDownloadStartTime = MyBase.Columns("DownloadStartTime")
            Me.columnDownloadEndTime = MyBase.Columns("DownloadEndTime")
            Me.columnTransferType = MyBase.Columns("TransferType")
            Me.columnACSToDownload = MyBase.Columns("ACSToDownload")
            Me.columnDMCToDownload = MyBase.Columns("DMCToDownload")
            Me.columnBootDownloadLocked = MyBase.Columns("BootDownloadLocked")
            Me.columnMainDownloadLocked = MyBase.Columns("MainDownloadLocked")
            Me.columnDeviceObject = MyBase.Columns("DeviceObject")
            Me.columnOrig_DHCPEnabled = MyBase.Columns("Orig_DHCPEnabled")
            Me.columnOrig_IPAddress = MyBase.Columns("Orig_IPAddress")
            Me.columnOrig_IPMask = MyBase.Columns("Orig_IPMask")
            Me.columnOrig_IPRouter = MyBase.Columns("Orig_IPRouter")
            Me.columnInstanceNumberUpdated = MyBase.Columns("InstanceNumberUpdated")
            Me.columnDHCPEnabledUpdated = MyBase.Columns("DHCPEnabledUpdated")
            Me.columnControllerInfoRetrieved = MyBase.Columns("ControllerInfoRetrieved")
            Me.columnObjectReference = MyBase.Columns("ObjectReference")
            Me.columnCmdAction = MyBase.Columns("CmdAction")
            Me.columnStatusCode = MyBase.Columns("StatusCode")
            Me.columnAttempt = MyBase.Columns("Attempt")
        End Sub
        
    End Class
    
End Class
