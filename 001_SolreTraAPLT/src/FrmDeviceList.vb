' Declares the controls, state and events of a device-list window: toolbar items, and the columns
' of a data grid that holds per-device identity, network, firmware-version and download settings.
' The class is partial, so these members are shared with its other declarations. Nothing here
' runs. With Option Strict and Explicit on and Infer off, every variable must be declared with an
' explicit type and narrowing conversions must be written out.
Option Strict On
Option Explicit On
Option Infer Off
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmDeviceList
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer

    Friend WithEvents TsmText_ClearAll As ToolStripMenuItem
    ''' <summary>
    ''' Toolbar items are declared WithEvents, so methods of this class can handle their events
    ''' through Handles clauses.
    ''' </summary>
    Friend WithEvents TslIncludeFirmware As ToolStripLabel
    Friend WithEvents TscIncludeFirmware As ToolStripComboBox
    Friend WithEvents TslTransferPreference As ToolStripLabel
    Friend WithEvents tsbNeverMulticast As ToolStripButton
    Friend WithEvents TslSpace As ToolStripLabel
    Friend WithEvents TsbRefreshGrid As ToolStripButton
    ''' <summary>
    ''' Grid column fields are WithEvents as well.
    ''' </summary>
    Friend WithEvents DgvMain_RowIndex As DataGridViewTextBoxColumn
    Friend WithEvents dgvMain_Selected As DataGridViewCheckBoxColumn
    Friend WithEvents dgvMain_Discovered As DataGridViewCheckBoxColumn
    Friend WithEvents dgvMain_Status As DataGridViewTextBoxColumn
    Friend WithEvents dgvMain_LoadActionDisplay As DataGridViewTextBoxColumn
    Friend WithEvents DgvMain_Attempt As DataGridViewTextBoxColumn
    Friend WithEvents dgvMain_DownloadStatus As DataGridViewTextBoxColumn
    Friend WithEvents dgvMain_ComputerName As DataGridViewTextBoxColumn
    Friend WithEvents dgvMain_SystemName As DataGridViewTextBoxColumn
    Friend WithEvents dgvMain_DeviceName As DataGridViewTextBoxColumn
    Friend WithEvents dgvMain_ModelName As DataGridViewTextBoxColumn
    Friend WithEvents dgvMain_ControllerNumber As DataGridViewTextBoxColumn
    Friend WithEvents dgvMain_InstanceNumber As DataGridViewTextBoxColumn
    Friend WithEvents dgvMain_MACAddress As DataGridViewTextBoxColumn
    Friend WithEvents dgvMain_CAFfilename As DataGridViewTextBoxColumn
    ''' <summary>
    ''' Clicks on a button column arrive through the grid's cell events, not as events of separate
    ''' button controls.
    ''' </summary>
    Friend WithEvents dgvMain_BrowseCAFFilename As DataGridViewButtonColumn
    Friend WithEvents dgvMain_DHCPEnabled As DataGridViewCheckBoxColumn
    Friend WithEvents dgvMain_IPAddress As DataGridViewTextBoxColumn
    Friend WithEvents dgvMain_IPMask As DataGridViewTextBoxColumn
    Friend WithEvents dgvMain_IPRouter As DataGridViewTextBoxColumn
    Friend WithEvents dgvMain_ActivateAfterTransfer As DataGridViewCheckBoxColumn
    Friend WithEvents dgvMain_EnableLogicWhenActivated As DataGridViewCheckBoxColumn
    Friend WithEvents dgvMain_BootCodeVersion As DataGridViewTextBoxColumn
    Friend WithEvents dgvMain_MainCodeVersion As DataGridViewTextBoxColumn
    Friend WithEvents dgvMain_ForceBootDownload As DataGridViewCheckBoxColumn
    Friend WithEvents dgvMain_ForceMainDownload As DataGridViewCheckBoxColumn
    Friend WithEvents dgvMain_BootDownloadLocked As DataGridViewCheckBoxColumn
    Friend WithEvents dgvMain_MainDownloadLocked As DataGridViewCheckBoxColumn
    ''' <summary>
    ''' Combo-box column, so each row gets its own drop-down cell.
    ''' </summary>
    Friend WithEvents dgvMain_CmdAction As DataGridViewComboBoxColumn

    ''' <summary>
    ''' A class-level Const without a modifier is Private and its value is fixed at compile time.
    ''' </summary>
    Const TRANSLATE_CONTEXT As String = "frmDeviceList"

#Region "Attributes & Properties"
    ''' <summary>
    ''' Starts as Nothing until assigned, so any use must allow for that.
    ''' </summary>
    Private m_deviceListRow As Utils_DS.DeviceListRow 'Attach to the item getting selected

#End Region 'Attributes & Properties

#Region "Events"
    ''' <summary>
    ''' RaiseEvent on an event with no subscribers does nothing.
    ''' </summary>
    Public Event Discovery_Requested As Discovery_RequestedEventHandler
    Public Event Discovery_Cancelled As Discovery_CancelledEventHandler
    Public Event ControllerInfo_Show As ControllerInfo_ShowEventHandler
    Public Event Validation_Requested As Validation_RequestedEventHandler

#End Region ' Events

#Region "Child Window Events"
    ''' <summary>
    ''' Handlers must match the signature of the named delegate type.
    ''' </summary>
    Public Event Button_Next_Enabled As Button_Next_EnabledEventHandler

#End Region

End Class
