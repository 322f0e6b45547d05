' Declares the main window's designer-managed parts: the labels, combo boxes, buttons, menus,
' progress bars and radio buttons it shows, the background workers and timers that drive its
' operations, and fields that track the current step, loading flags and helper threads. Every
' control and worker is declared WithEvents, so handlers in the class can bind to them with
' Handles clauses. The class also declares the Kernel32 SetThreadExecutionState entry point, and
' this Imports supplies the DllImport attribute and CharSet enumeration used by that declaration.
Imports System.Runtime.InteropServices

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Each Friend WithEvents field is visible to the rest of the assembly. Assigning a new object
    ''' to one detaches its Handles-bound handlers from the old instance and attaches them to the
    ''' new one.
    ''' </summary>
    Friend WithEvents lblBACnetRouter_NetworkInterface As System.Windows.Forms.Label
    Friend WithEvents cmbBACnetRouter_NetworkInterface As System.Windows.Forms.ComboBox
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    ''' <summary>
    ''' A BackgroundWorker runs DoWork on a pool thread. When started from the UI thread, it raises
    ''' ProgressChanged and RunWorkerCompleted back on that thread, so slow calls stay off the
    ''' window while their results can still update controls.
    ''' </summary>
    Friend WithEvents bgwConnection As System.ComponentModel.BackgroundWorker
    ''' <summary>
    ''' A System.Windows.Forms.Timer raises Tick through the message loop on the UI thread, so its
    ''' handler may touch controls directly but freezes the window for as long as it runs.
    ''' </summary>
    Friend WithEvents tmrRefreshUI As System.Windows.Forms.Timer
    Friend WithEvents ssStatusLabel As System.Windows.Forms.Label
    Friend WithEvents bgwDisconnect As System.ComponentModel.BackgroundWorker
    Friend WithEvents bgwStartDeviceDiscoveryRequest As System.ComponentModel.BackgroundWorker
    Friend WithEvents bgwGetDiscoveredDeviceList As System.ComponentModel.BackgroundWorker
    Friend WithEvents bgwDownload As System.ComponentModel.BackgroundWorker
    Friend WithEvents bgwGetControllerInfo As System.ComponentModel.BackgroundWorker
    Friend WithEvents BgwGetDownloadActions As System.ComponentModel.BackgroundWorker
    Friend WithEvents bgwGetControllerPackage As System.ComponentModel.BackgroundWorker
    Friend WithEvents tlpProgress As TableLayoutPanel
    Friend WithEvents prbProgress As ProgressBar
    Friend WithEvents msMain As MenuStrip
    Friend WithEvents mnuAdmin As ToolStripMenuItem
    Friend WithEvents mnuHelp As ToolStripMenuItem
    Friend WithEvents mnuHelpLicensing As ToolStripMenuItem
    Friend WithEvents mnuHelpSep1 As ToolStripSeparator
    Friend WithEvents mnuHelpReleaseHistory As ToolStripMenuItem
    Friend WithEvents mnuHelpSep2 As ToolStripSeparator
    Friend WithEvents mnuHelpAbout As ToolStripMenuItem
    Friend WithEvents tmrShowReleaseHistory As Timer
    Friend WithEvents mnuFile As ToolStripMenuItem
    Friend WithEvents mnuFilePreference As ToolStripMenuItem
    Friend WithEvents mnuFileSep1 As ToolStripSeparator
    Friend WithEvents mnuFileExit As ToolStripMenuItem
    Friend WithEvents bgwSetInstanceNumber As System.ComponentModel.BackgroundWorker
    Friend WithEvents mnuTest As ToolStripMenuItem
    Friend WithEvents mnuTestCheckSpecialChars As ToolStripMenuItem
    Friend WithEvents mnuAdminViewDefinition As ToolStripMenuItem
    Friend WithEvents picResult As PictureBox
    Friend WithEvents btnShowLog As Button
    Friend WithEvents lblDownloadCancelled As Label
    Friend WithEvents tmrRefreshDownloadStatus As Timer
    Friend WithEvents bgwCheckCommandStatus As System.ComponentModel.BackgroundWorker
    Friend WithEvents mnuHelpShowUserManual As ToolStripMenuItem
    Friend WithEvents btnNxEPassthru_HostName_Lookup As Button
    Friend WithEvents lblBACnetRouter_AddressDot2 As Label
    Friend WithEvents lblBACnetRouter_AddressDot3 As Label
    Friend WithEvents bgwGetSupervisoryList As System.ComponentModel.BackgroundWorker
    Friend WithEvents bgwGetTrunkList As System.ComponentModel.BackgroundWorker
    Friend WithEvents cmbNxEPassthru_HostName As ComboBox
    Friend WithEvents prbNxEPassthru_LoginProgress As ProgressBar
    Friend WithEvents ErrorProvider As ErrorProvider
    Friend WithEvents tlpStep0 As TableLayoutPanel
    Friend WithEvents grbToolMode As GroupBox
    Friend WithEvents tlpToolMode As TableLayoutPanel
    Friend WithEvents RabMode_TransferToDevice As RadioButton
    Friend WithEvents RabMode_ReadWriteAttr As RadioButton
    Friend WithEvents btnReadAttribute As Button
    Friend WithEvents btnWriteAttribute As Button
    Friend WithEvents ShowCAFObjectSelectorToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents bgwReadAttribute As System.ComponentModel.BackgroundWorker
    Friend WithEvents bgwWriteAttribute As System.ComponentModel.BackgroundWorker
    Friend WithEvents mnuEdit As ToolStripMenuItem
    Friend WithEvents mnuEditDelete As ToolStripMenuItem
    Friend WithEvents btnSetMAPDefault As Button
    Friend WithEvents BgwCancelDownload As System.ComponentModel.BackgroundWorker
    Friend WithEvents TmrCancelGetDowloadingActions As Timer
    Friend WithEvents RabMode_TransferToComputer As RadioButton
    Friend WithEvents BtnUpload As Button
    Friend WithEvents mnuTestClipboard As ToolStripMenuItem
    Friend WithEvents BgwMulticastDownload As System.ComponentModel.BackgroundWorker
    Friend WithEvents BgwLoadPackages As System.ComponentModel.BackgroundWorker
    Friend WithEvents BgwCalculatePlan As System.ComponentModel.BackgroundWorker
    Friend WithEvents BgwBuildControllerList As System.ComponentModel.BackgroundWorker
    Friend WithEvents BgwSetDHCPEnabled As System.ComponentModel.BackgroundWorker
    Friend WithEvents mnuTestNoLicenseDialog As ToolStripMenuItem
    Friend WithEvents BgwGetDiscoveredDeviceInfo As System.ComponentModel.BackgroundWorker
    Friend WithEvents BgwUpdateInstanceNumber As System.ComponentModel.BackgroundWorker
    Friend WithEvents BgwRefreshGridAfterUpdate As System.ComponentModel.BackgroundWorker
    Friend WithEvents RabMode_OnlineCommand As RadioButton
    Friend WithEvents BtnOnlineCommand As Button
    Friend WithEvents bgwApplyCommand As System.ComponentModel.BackgroundWorker
    Friend WithEvents picWarning As PictureBox
    Friend WithEvents TmrCheckResult As Timer
    Friend WithEvents TmrKeepAwake As Timer
    Friend WithEvents TmrRecoverProcess As Timer
    Friend WithEvents TmrRecoverProcess2 As Timer

    ''' <summary>
    ''' A Const with no access modifier in a class is Private, and its value is fixed at compile
    ''' time.
    ''' </summary>
    Const DICT_Context As String = "MainUI"

    '''''''''''''''''''
    ' DO NOT MOVE CODE BELOW TO ANOTHER FILE OTHERWISE DICTIONARY WILL FAIL TO LOAD STRINGS FOR TRANSLATION MANAGEMENT !!!

    ' Performance optimization by reducing the amount of draw() cycles passing through UI layout calculations
    Private _isInitComponents As Boolean

#Region "Window properties"
    ''' <summary>
    ''' Unlike the previous-step field below, this one is Friend, so other code in the assembly can
    ''' read or set the step. Both start at zero.
    ''' </summary>
    Friend m_CurrentStep As Integer '' Tab control step
    Private m_PreviousStep As Integer '' Tab control step
#End Region


#Region "Class Variables"
    ''' <summary>
    ''' Integer fields start at zero and Boolean fields at False, so this counter and the flags here
    ''' and below begin cleared each time a form instance is created.
    ''' </summary>
    Private mintProgressCounter As Integer
    Private m_DiscoverAfterConnecting As Boolean
    Private m_DiscoveryByProcess As Boolean
    ''' <summary>
    ''' ReadOnly allows assignment only in this declaration or in a FrmMain constructor. With no
    ''' initializer, the field holds Nothing until a constructor assigns it.
    ''' </summary>
    Private ReadOnly m_Thread As Threading.Thread

#End Region

    Private m_IsLoading_SupervisoryDevice As Boolean
    Private m_IsLoading_TrunkList As Boolean


    ''' <summary>
    ''' These thread references are ordinary, writable fields, so each can be pointed at a newly
    ''' created thread. They start as Nothing, and the counter below starts at zero.
    ''' </summary>
    Private m_GetDowloadingActionsThread As Threading.Thread
    Private m_GetDowloadingActionsCHKThread As Threading.Thread
    Private m_numbOfCHK As Integer

    ''' <summary>
    ''' Prevent computer from sleeping
    ''' </summary>
    ''' <remarks>This impacts only the current execution thread</remarks>
    <DllImport("Kernel32.DLL", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function SetThreadExecutionState(ByVal state As EXECUTION_STATE) As EXECUTION_STATE
    End Function

End Class
