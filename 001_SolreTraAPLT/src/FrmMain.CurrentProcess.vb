' Manages the main form's transfer run: closing the form during a transfer, preparing each device
' before a transfer, and following the device commands once they have been sent. Each device is
' prepared by a chain of BackgroundWorkers. GetDownloadActions runs first. Its completion handler
' starts the package worker, whose completion handler builds the controller's load operations and
' license state. Both paths end in GetMultiControllersDownloadActions. The DoWork handlers run on
' worker threads and the RunWorkerCompleted handlers on the UI thread. All of them share the
' form-level p_ flags, pobjControllerInfo and the current p_drDeviceList row, so the workers must
' run one after another.
Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports SolreTra.Garvevex.BasicServices
Imports SolreTra.Garvevex.NetworkManagement
Imports SolreTra.Garvevex.ObjectClassManagement
Imports SolreTra.Garvevex.PropertyTypeManagement
Imports SolreTra.APLT.Mce.MceGlobal
Imports SolreTra.APLT.Mce
Imports System.Xml
Imports SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers

Imports MetaDM = SolreTra.Garvevex.DeviceManagement
Imports FC = Garvevex.FCAccess
Imports SolreTra.Tools.Garvevex.DeviceMessaging
Imports SolreTra.Tools.Garvevex.DeviceMessaging.Mce
Imports SolreTra.Tools.Garvevex.DeviceMessaging.Soap
Imports System.Net.Http
Imports System.Text.Json
Imports System.Threading.Tasks

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

#Region "Init form"
#End Region

#Region "Current Process"


    ''' <summary>
    ''' Close handler for the form. During an upload or download it never lets the form close.
    ''' Instead it turns the close attempt into a cancel request through p_IsStopDownloading, which
    ''' is the one flag used for both directions. Otherwise it asks for confirmation and then runs
    ''' the shutdown: disconnect, save the window settings, stop the bridge.
    ''' </summary>
    Private Sub FrmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)
        Dim lintResponse As Integer
        Dim lStrMsg As String
        Dim lStrTitle As String

        ' The transfer branch is taken only when p_IsDownloading is set and the tool is in one of
        ' the two transfer modes. Read/write or online-command work that is still running falls
        ' through to the normal exit prompt. Inside the transfer branch every path sets e.Cancel,
        ' so the form stays open whether or not the user confirms.
        Try
            'Capire se vi è un transfer up/down in corso e nel caso emetter messaggio di avvertimento, se confermato va avanti
            If p_IsDownloading And (p_ToolMode = EnuToolMode.TransferToDevice Or p_ToolMode = EnuToolMode.TransferToComputer) Then
                If p_ToolMode = EnuToolMode.TransferToDevice Then
                    'Transfer Down - vedi se e gia in corso il cancel request, se si un avviso e basta, senno chiedi di cancellare e setta la variabile globale che fermera' il transfer
                    If p_IsStopDownloading Then
                        ' A cancel is already pending, so the user is only told to wait; asking
                        ' again would change nothing.
                        lStrMsg = "The cancellation of the downloading process has been already activated."
                        lStrMsg = lStrMsg & vbCrLf & vbCrLf & "Please wait until the current download is completed"
                        lStrTitle = "Cancelling Downloading Process."
                        MsgBox(lStrMsg, MsgBoxStyle.Information, lStrTitle)
                        ShowWaitSignal(True)
                        e.Cancel = True

                    Else
                        lStrMsg = "Do you want to cancel the downloading process ?"
                        lStrMsg = lStrMsg & vbCrLf & vbCrLf & "Please confirm."
                        lStrTitle = "Cancelling Downloading Process."
                        lintResponse = MsgBox(lStrMsg, MsgBoxStyle.Question + MsgBoxStyle.YesNo, lStrTitle)

                        ' Answering No leaves p_IsStopDownloading as it was. The close is still
                        ' cancelled below, so the download carries on.
                        If lintResponse = MsgBoxResult.Yes Then
                            'User wants to cancel the downloading process
                            p_IsStopDownloading = True
                            lblDownloadCancelled.Text = "Cancelling Downloading Process." & vbCrLf & "Please wait until the current download is completed."
                            lblDownloadCancelled.Visible = True
                        End If
                        ShowWaitSignal(True)
                        e.Cancel = True

                    End If
                Else
                    'Transfer Up - vedi se e gia in corso il cancel request, se si un avviso e basta, senno chiedi di cancellare e setta la variabile globale che fermera' il transfer
                    If p_IsStopDownloading Then
                        lStrMsg = "The cancellation of the uploading process has been already activated."
                        lStrMsg = lStrMsg & vbCrLf & vbCrLf & "Please wait until the current upload is completed"
                        lStrTitle = "Cancelling Uploading Process."
                        MsgBox(lStrMsg, MsgBoxStyle.Information, lStrTitle)
                        ShowWaitSignal(True)
                        e.Cancel = True

                    Else
                        lStrMsg = "Do you want to cancel the uploading process ?"
                        lStrMsg = lStrMsg & vbCrLf & vbCrLf & "Please confirm."
                        lStrTitle = "Cancelling Uploading Process."
                        lintResponse = MsgBox(lStrMsg, MsgBoxStyle.Question + MsgBoxStyle.YesNo, lStrTitle)

                        If lintResponse = MsgBoxResult.Yes Then
                            'User wants to cancel the uploading process
                            p_IsStopDownloading = True
                            lblDownloadCancelled.Text = "Cancelling Uploading Process." & vbCrLf & "Please wait until the current upload is completed."
                            lblDownloadCancelled.Visible = True
                        End If

                        ShowWaitSignal(True)
                        e.Cancel = True

                    End If
                End If
            Else
                'Chiedi se vuole uscire, se confermra la fine altrimenti non esce
                lStrMsg = "Do you really want to exit the application ?"
                lStrMsg = lStrMsg & vbCrLf & vbCrLf & "Please confirm."
                lStrTitle = "Exit Application."

                ' OrElse skips the dialog when p_ForceFormClose is set, as the preferences handler
                ' does before it asks for a restart. That flag is checked only here, so a running
                ' transfer still blocks the close even when the flag is set.
                If p_ForceFormClose = True OrElse
                   MsgBox(lStrMsg, MsgBoxStyle.Question + MsgBoxStyle.YesNo, lStrTitle) = MsgBoxResult.Yes Then

                    'Disconnetti tutte le risorse
                    If p_ProcessStep > 0 Then
                        ' In multicast transfer-to-device mode the connection is reset before
                        ' StartDisconnect. Task.Run moves the async work onto a pool thread, and
                        ' GetResult blocks the UI thread until it finishes, so the reset's
                        ' continuations do not need the blocked UI thread. The package manager
                        ' reference is dropped afterwards.
                        If pInitSettings.EnableMulticastDownload = True AndAlso p_ToolMode = EnuToolMode.TransferToDevice Then
                            Task.Run(Function() ResetConnection_Async()).GetAwaiter().GetResult()
                            If p_PackageManager IsNot Nothing Then
                                p_PackageManager = Nothing
                            End If
                        End If
                        StartDisconnect()
                    End If

                    ' Save Colonne variabili e Loc windows
                    GetInitComunicationSettings()
                    With pInitSettings
                        .Last_ComunicationMethod = p_ComunicationMethod
                        .Last_WindowState = Me.WindowState

                        ' The size and location are stored only for a Normal window. A maximized
                        ' or minimized close keeps the last normal bounds, and only the state
                        ' itself is updated.
                        If .Last_WindowState = FormWindowState.Normal Then
                            .Last_WindowLocationX = Me.Location.X
                            .Last_WindowLocationY = Me.Location.Y
                            .Last_WindowWidth = Me.Width
                            .Last_WindowHeight = Me.Height
                        End If

                        .Save("")
                    End With

                    ' The data layer's engine threads keep the process alive until it stops; the
                    ' disconnect request goes out first.
                    While bgwDisconnect.IsBusy : Application.DoEvents() : End While
                    ' The wait loop just above spins until bgwDisconnect is idle.
                    ' Application.DoEvents lets that worker's completion, which is delivered
                    ' through this thread's message loop, actually run; without it IsBusy could
                    ' stay True forever. Only after that is the bridge stopped.
                    mobjBridge.Stop()
                Else
                    e.Cancel = True

                End If
            End If

        Catch ex As Exception
            'Shows an unexpected error message.
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)

        End Try

    End Sub


    ''' <summary>
    ''' Runs GetDownloadActions on the worker thread. Its results are read by the completion handler
    ''' below through shared form state such as p_CAF_is_valid_for_device, not through e.Result.
    ''' </summary>
    Private Sub BgwGetDownloadActions_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BgwGetDownloadActions.DoWork
        Call GetDownloadActions()
    End Sub

    Private Sub BgwGetDownloadActions_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BgwGetDownloadActions.RunWorkerCompleted
        Try
            ' A valid CAF moves the same device on to the package worker. Otherwise the row gets
            ' the -99 status that this file uses for failed devices, shows NO ACTIONS, and the
            ' multi-controller step is called directly, skipping the package step.
            If p_CAF_is_valid_for_device = True Then
                StartBackgroundWorker(bgwGetControllerPackage)

            Else
                'Modify device info, mark as failed with no actions
                Dim lStrStatus = "Device info not readable (possible comunication issue)"
                p_drDeviceList.ProcessStatus = -99
                p_drDeviceList.Status = lStrStatus
                p_drDeviceList.LoadActionDisplay = "NO ACTIONS"

                'Get download actions and check completed
                Call GetMultiControllersDownloadActions(p_CurrentDeviceModelName)
            End If

        Catch ex As Exception
            'Shows an unexpected error message.
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)

        End Try
    End Sub

    ''' <summary>
    ''' Runs GetControllerPackageData on the worker thread. The completion handler then reads
    ''' p_PackageData.
    ''' </summary>
    Private Sub BgwGetControllerPackage_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bgwGetControllerPackage.DoWork
        Call GetControllerPackageData()
    End Sub

    ''' <summary>
    ''' Turns the fetched package into the controller's load-operation rows and the device row's
    ''' license status. Nothing inside the Try happens unless p_PackageData, pobjControllerInfo and
    ''' p_drDeviceList are all set. The Finally still calls GetMultiControllersDownloadActions in
    ''' every case, including after an exception.
    ''' </summary>
    Private Sub BgwGetControllerPackage_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwGetControllerPackage.RunWorkerCompleted
        Try

            Dim lblnOK As Boolean = False

            If p_PackageData IsNot Nothing AndAlso pobjControllerInfo IsNot Nothing AndAlso p_drDeviceList IsNot Nothing Then
                pobjControllerInfo.TransferType = p_PackageData.TransferType
                p_drDeviceList.TransferType = p_PackageData.TransferType
                pobjControllerInfo.ASCToDownload = p_drDeviceList.ACSToDownload
                pobjControllerInfo.DMCToDownload = p_drDeviceList.DMCToDownload

                ' The package passes this first check if it carries at least one license, or if
                ' its trunk is MSTP. Any other package without licenses is marked as failed here
                ' and skips the license-status step.
                If p_PackageData.Licenses.Any Then
                    lblnOK = True

                Else
                    If p_PackageData.TrunkCommunicationType = TrunkType.MSTP Then 'No Garvevex UI dependency.
                        lblnOK = True   'Package not validated by licenses

                    Else
                        p_drDeviceList.ProcessStatus = -99 'Operazione fallita
                        p_drDeviceList.Status = "Invalid Package License"
                        p_drDeviceList.LoadActionDisplay = "NO ACTIONS"

                    End If
                End If

                If lblnOK Then
                    Dim lblnInsertRowInMemDT As Boolean = False
                    Dim lblnLockDevice As Boolean = False

                    ' LoadOperation is created on first use and cleared on every run. The rows
                    ' added below therefore describe only the current package and device, not
                    ' earlier ones.
                    If pobjControllerInfo.LoadOperation Is Nothing Then
                        pobjControllerInfo.LoadOperation = New DataSet_Info.dtOperationDataTable
                    End If
                    pobjControllerInfo.LoadOperation.Clear()

                    ' The license status compares the installed license with the package. Only the
                    ' Licensed case fills operations and sets InQueue; Expired, Missing and
                    ' Invalid each set -99 with their own display text.
                    Dim llngPackageLicenseStatus = SwMonetarization.GetPackageLicenseStatus(p_InstalledLicense, p_PackageData)

                    Select Case llngPackageLicenseStatus
                        Case SwMonetarization.EnuPackageLicenseStatus.Licensed
                            'Load Operations on Controller class (Only in memory)
                            Select Case p_ToolMode
                                ' Adds up to four operation rows, at fixed indexes 0 to 3, for
                                ' boot code, main code, the application and the remote package.
                                ' The last argument of InserUpdateLoadOperationDT says whether the
                                ' row is added.
                                Case EnuToolMode.TransferToDevice
                                    'Write "T" to insert row of Download Operation:
                                    '"ASCBootDownload" + "/" + "ASCBootDownloadLocked" + "/T Row "
                                    '"ASCMainDownload" + "/" + "ASCMainDownloadLocked" + "/T Row "
                                    '"ASCTTScheduleDownload" + "/" + ------------------/T Row "

                                    '************* ASCBootDownload **************
                                    lblnInsertRowInMemDT = False
                                    ' Both flags are reset before each Select, so a necessity
                                    ' value other than the three listed leaves the operation
                                    ' unselected and unlocked. Example: Required gives insert True
                                    ' and lock True; Recommended gives True and False; Optional
                                    ' gives False and False.
                                    lblnLockDevice = False
                                    Select Case DownloadRules.IsOperationNeeded(p_DeviceLoadAction, OperationType.TransferBootCodeToDevice)
                                        Case NeccessityType.Required
                                            lblnInsertRowInMemDT = True
                                            lblnLockDevice = True
                                        Case NeccessityType.Recommended
                                            lblnInsertRowInMemDT = True
                                            lblnLockDevice = False
                                        Case NeccessityType.Optional
                                            lblnInsertRowInMemDT = False
                                            lblnLockDevice = False
                                    End Select

                                    p_drDeviceList.ForceBootDownload = lblnInsertRowInMemDT
                                    p_drDeviceList.BootDownloadLocked = lblnLockDevice

                                    ' The ForceBootDownload and BootDownloadLocked values stored
                                    ' on the device row just above come from the same two flags.
                                    ' The grid therefore matches the in-memory operation row at
                                    ' index 0.
                                    pobjControllerInfo.InserUpdateLoadOperationDT(0, pobjControllerInfo.BootCodeVersion, "Not Started", EnuOperationType.DownloadBootCode, lblnInsertRowInMemDT)

                                    '************* ASCMainDownload **************
                                    lblnInsertRowInMemDT = False
                                    ' Main code follows the same rule as boot code and feeds
                                    ' ForceMainDownload, MainDownloadLocked and row index 1.
                                    lblnLockDevice = False
                                    Select Case DownloadRules.IsOperationNeeded(p_DeviceLoadAction, OperationType.TransferMainCodeToDevice)
                                        Case NeccessityType.Required
                                            lblnInsertRowInMemDT = True
                                            lblnLockDevice = True
                                        Case NeccessityType.Recommended
                                            lblnInsertRowInMemDT = True
                                            lblnLockDevice = False
                                        Case NeccessityType.Optional
                                            lblnInsertRowInMemDT = False
                                            lblnLockDevice = False
                                    End Select

                                    p_drDeviceList.ForceMainDownload = lblnInsertRowInMemDT
                                    p_drDeviceList.MainDownloadLocked = lblnLockDevice

                                    pobjControllerInfo.InserUpdateLoadOperationDT(1, pobjControllerInfo.FirmwareVersion, "Not Started", EnuOperationType.DownloadMainCode, lblnInsertRowInMemDT)

                                    '************* ASCCAFDownload (cannot be unchecked) **************
                                    lblnInsertRowInMemDT = True
                                    ' Row 2, the application download, is always inserted whatever
                                    ' the rules return.
                                    pobjControllerInfo.InserUpdateLoadOperationDT(2, p_CAFVersion, "Not Started", EnuOperationType.DownloadApplication, lblnInsertRowInMemDT)

                                    '************* ASCTTSchedule *******************
                                    lblnInsertRowInMemDT = False
                                    ' The remote-package row at index 3 is decided by the
                                    ' TransferRemotePackageToDevice rule and uses p_CAFVersion as
                                    ' its version.
                                    lblnLockDevice = False
                                    Select Case DownloadRules.IsOperationNeeded(p_DeviceLoadAction, OperationType.TransferRemotePackageToDevice)
                                        Case NeccessityType.Required
                                            lblnInsertRowInMemDT = True
                                            lblnLockDevice = True
                                        Case NeccessityType.Recommended
                                            lblnInsertRowInMemDT = True
                                            lblnLockDevice = False
                                        Case NeccessityType.Optional
                                            lblnInsertRowInMemDT = False
                                            lblnLockDevice = False
                                    End Select

                                    pobjControllerInfo.InserUpdateLoadOperationDT(3, p_CAFVersion, "Not Started", EnuOperationType.DownloadRemotePackage, lblnInsertRowInMemDT)

                                    ' Rebuilds LoadActionString and LoadActionDisplay from the
                                    ' rows just written, then copies them to the device row. The
                                    ' rows must be complete before these calls run.
                                    pobjControllerInfo.UpdateLoadActionString()
                                    p_drDeviceList.LoadActionString = pobjControllerInfo.LoadActionString

                                    pobjControllerInfo.UpdateLoadActionDisplay()
                                    p_drDeviceList.LoadActionDisplay = pobjControllerInfo.LoadActionDisplay

                                Case EnuToolMode.TransferToComputer
                                    ' An upload always gets a single row at index 2, the same slot
                                    ' the application download uses, with UploadApplication as its
                                    ' type.
                                    lblnInsertRowInMemDT = True
                                    lblnLockDevice = True

                                    '*************** Upload APPLICATION ****************
                                    pobjControllerInfo.InserUpdateLoadOperationDT(2, p_CAFVersion, "Not Started", EnuOperationType.UploadApplication, lblnInsertRowInMemDT)

                                    pobjControllerInfo.UpdateLoadActionString()
                                    p_drDeviceList.LoadActionString = pobjControllerInfo.LoadActionString

                                    pobjControllerInfo.UpdateLoadActionDisplay()
                                    p_drDeviceList.LoadActionDisplay = pobjControllerInfo.LoadActionDisplay

                                ' Attribute and online-command modes build no operations; the row
                                ' only shows VALIDATED.
                                Case EnuToolMode.ReadWriteAttribute, EnuToolMode.OnlineCommand
                                    p_drDeviceList.LoadActionString = ""
                                    p_drDeviceList.LoadActionDisplay = "VALIDATED"

                            End Select

                            ' Only licensed devices reach InQueue. Every other license status sets
                            ' -99 below.
                            p_drDeviceList.ProcessStatus = ProcessStatus.InQueue     'Operazione terminata, pronta a procedere

                        Case SwMonetarization.EnuPackageLicenseStatus.Expired
                            p_drDeviceList.ProcessStatus = -99
                            p_drDeviceList.LoadActionString = ""
                            p_drDeviceList.LoadActionDisplay = "EXPIRED LICENSE"

                        Case SwMonetarization.EnuPackageLicenseStatus.Missing
                            p_drDeviceList.ProcessStatus = -99
                            p_drDeviceList.LoadActionString = ""
                            p_drDeviceList.LoadActionDisplay = "MISSING LICENSE"

                        Case SwMonetarization.EnuPackageLicenseStatus.Invalid
                            p_drDeviceList.ProcessStatus = -99
                            p_drDeviceList.LoadActionString = ""
                            p_drDeviceList.LoadActionDisplay = "INVALID LICENSE"
                    End Select

                    ' Verbose logging is switched on by a file named VerboseErrorLog.aplt in the
                    ' application path. File.Exists returns False for a directory of that name.
                    ' When it is on, the installed-license table is saved as XML and the package
                    ' data as indented JSON.
                    If llngPackageLicenseStatus <> SwMonetarization.EnuPackageLicenseStatus.Licensed Then   'License problem, log the details if verbose logging is enabled
                        Const LOG_SUBFOLDER As String = "VerboseErrorLog.aplt"

                        If File.Exists(pGlobalInfo.AppPath & "\" & LOG_SUBFOLDER) Then
                            Dim lStrSaveFilePath = ModErrorLog.GetLicenseDatatableLogFilename()

                            ' The old log is deleted first, even when there is nothing new to
                            ' write. A license or package that is Nothing then leaves no file from
                            ' an earlier failure behind.
                            If File.Exists(lStrSaveFilePath) Then
                                File.Delete(lStrSaveFilePath)
                            End If

                            If p_InstalledLicense IsNot Nothing Then
                                p_InstalledLicense.WriteXml(lStrSaveFilePath)
                            End If

                            lStrSaveFilePath = ModErrorLog.GetPackageDataLogFilename()
                            If File.Exists(lStrSaveFilePath) Then
                                File.Delete(lStrSaveFilePath)
                            End If
                            If p_PackageData IsNot Nothing Then
                                Dim jsonWriterOptions As New JsonSerializerOptions() With {.WriteIndented = True}
                                Dim jsonData = JsonSerializer.Serialize(p_PackageData, jsonWriterOptions)

                                System.IO.File.WriteAllText(lStrSaveFilePath, jsonData)
                            End If

                        End If
                    End If


                End If
            End If

        Catch ex As Exception
            'Shows an unexpected error message.
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)

        Finally           'Get download actions and check completed
            ' Finally runs after both success and failure, and also after the null-guard path, so
            ' the device sequence always moves on to the next step.
            Call GetMultiControllersDownloadActions(p_CurrentDeviceModelName)

        End Try
    End Sub

    ''' <summary>
    ''' True starts the progress bar's marquee and the wait cursor. False hides the bar, sets the
    ''' animation speed to 0 and restores the default cursor. If setting either state throws, the
    ''' Catch falls back to the idle state.
    ''' </summary>
    Private Sub ShowWaitSignal(ByVal showWait As Boolean)
        Try
            If showWait Then
                prbProgress.Visible = True
                prbProgress.MarqueeAnimationSpeed = 20
                Me.Cursor = Cursors.WaitCursor
            Else
                prbProgress.Visible = False
                prbProgress.MarqueeAnimationSpeed = 0
                Me.Cursor = Cursors.Default
            End If

        Catch ex As Exception
            prbProgress.Visible = False
            prbProgress.MarqueeAnimationSpeed = 0
            Me.Cursor = Cursors.Default

        End Try
    End Sub

#End Region


    Private Sub MnuHelpAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpAbout.Click
        Dim frmAbout1 As frmAbout

        Try
            frmAbout1 = New frmAbout
            If frmAbout1 IsNot Nothing Then
                frmAbout1.Product_Name = My.Application.Info.Title & " - " & My.Application.Info.Description
                frmAbout1.Application_Version = GetApplicationVersion()
                frmAbout1.Application_Copyright = My.Application.Info.Copyright
                frmAbout1.Application_CompanyName = My.Application.Info.CompanyName

                With frmAbout1
                    .ShowDialog()
                    .Dispose()
                End With

                frmAbout1 = Nothing
            End If

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)

        End Try

    End Sub

    Private Sub MnuHelpReleaseHistory_Click(sender As Object, e As EventArgs) Handles mnuHelpReleaseHistory.Click
        Dim lFrmReleaseHistory As FrmReleaseHistory

        Try
            lFrmReleaseHistory = New FrmReleaseHistory
            If lFrmReleaseHistory IsNot Nothing Then

                With lFrmReleaseHistory
                    .ShowDialog()
                    .Dispose()
                End With

                lFrmReleaseHistory = Nothing
            End If

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)

        End Try

    End Sub

    ''' <summary>
    ''' The timer is disabled before ShowReleaseHistory runs, so each time it is enabled it fires
    ''' only once, even if the call takes longer than the interval.
    ''' </summary>
    Private Sub TmrShowReleaseHistory_Tick(sender As Object, e As EventArgs) Handles tmrShowReleaseHistory.Tick
        Try
            tmrShowReleaseHistory.Enabled = False
            ShowReleaseHistory()

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)

        End Try

    End Sub

    ''' <summary>
    ''' Close raises the FormClosing handler, so the exit confirmation and the transfer-cancel logic
    ''' apply here too.
    ''' </summary>
    Private Sub MnuFileExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileExit.Click
        Try
            Me.Close()

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)

        End Try

    End Sub

    ''' <summary>
    ''' IsRestartNecessary is read before Dispose. The controller grid's columns are refreshed
    ''' whether or not a restart is needed.
    ''' </summary>
    Private Sub MnuFilePreference_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFilePreference.Click
        Dim lFrmPreference As FrmPreference

        Try
            lFrmPreference = New FrmPreference

            If lFrmPreference IsNot Nothing Then
                Dim lblnContinue As Boolean
                With lFrmPreference
                    .ShowDialog()
                    lblnContinue = .IsRestartNecessary
                    .Dispose()
                End With

                lFrmPreference = Nothing
                'Upgrade of Control List grid
                MobjControllerList.UpdateActivateAndLogicColumn()

                If lblnContinue = True Then
                    Dim lintResponse = MsgBox("To apply the changes it is necessary to restart the tool." & vbCrLf & vbCrLf & "Close the tool now?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Preferences")

                    If lintResponse = MsgBoxResult.Yes Then
                        ' Setting p_ForceFormClose makes FormClosing skip its exit prompt, so the
                        ' user is not asked twice. A transfer that is still running will still
                        ' cancel the close.
                        p_ForceFormClose = True
                        Me.Close()
                    End If
                End If
            End If

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)

        End Try

    End Sub

    Private Sub BgwSetInstanceNumber_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgwSetInstanceNumber.DoWork
        'Write the instance number to the device

        Try
            ' Runs SetInstanceNumber on the worker thread. Exceptions are caught here and reported
            ' through ErrHnd, so RunWorkerCompleted still runs afterwards.
            SetInstanceNumber(pobjControllerInfo)

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)

        End Try


    End Sub

    ''' <summary>
    ''' Marks the instance number as updated on both the controller object and the current device
    ''' row. AcceptChanges then commits the DeviceList edits, and the multi-device download
    ''' continues.
    ''' </summary>
    Private Sub BgwSetInstanceNumber_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwSetInstanceNumber.RunWorkerCompleted

        Try
            'Se e stata fatta una scrittura dell'istanza del device allora setto il flag per includuere lo step dell'update instance nella lista delle
            'operazioni da fare
            pobjControllerInfo.InstanceNumberUpdated = True
            p_drDeviceList.InstanceNumberUpdated = True

            MobjControllerList.Utils_DS.DeviceList.AcceptChanges()

            DownloadMultiDevices("")

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)

        End Try

    End Sub
    ''' <summary>
    ''' Test menu handler. It loads the dictionary file, looks up one entry by two fixed keys and
    ''' shows the result in a message box.
    ''' </summary>
    Private Sub MnuTestCheckSpecialChars_Click(sender As Object, e As EventArgs) Handles mnuTestCheckSpecialChars.Click
        Dim MSEADic As New MSEADictionaryXML(DICTIONARY_FILENAME)
        Dim msea = MSEADic.GetMSEAStringFromDictionary("425", "198")
        MsgBox(msea)
    End Sub

    ''' <summary>
    ''' Checks the device list. The second argument is True only in transfer-to-device mode. If the
    ''' list is valid, Next is enabled. If not, Next, Download and Upload are disabled, and the step
    ''' goes back to 1 after the current step is saved in m_PreviousStep.
    ''' </summary>
    Private Sub MobjControllerList_Validation_Requested() Handles MobjControllerList.Validation_Requested
        Try
            If MobjControllerList.IsValidDeviceListData(True, p_ToolMode = EnuToolMode.TransferToDevice) Then
                btnNext.Enabled = True
            Else
                btnNext.Enabled = False
                BtnDownload.Enabled = False
                BtnUpload.Enabled = False
                m_PreviousStep = m_CurrentStep
                m_CurrentStep = 1
            End If

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)

        End Try

    End Sub

    Private Sub MnuAdminViewDefinition_Click(sender As Object, e As EventArgs) Handles mnuAdminViewDefinition.Click
        Dim lFrmViewDefinition As FrmViewDefinition

        Try
            lFrmViewDefinition = New FrmViewDefinition

            If lFrmViewDefinition IsNot Nothing Then
                With lFrmViewDefinition
                    .ShowDialog()

                    ' IsViewDefinitionChanged is read before Dispose. The view combo is reloaded
                    ' only when a definition actually changed.
                    If .IsViewDefinitionChanged = True Then
                        MobjControllerList.LoadViewCombo(True)
                    End If
                    .Dispose()
                End With

                lFrmViewDefinition = Nothing
            End If

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

    End Sub

    Private Sub BtnShowLog_Click(sender As Object, e As EventArgs) Handles btnShowLog.Click
        ShowLogFile()

    End Sub
    ''' <summary>
    ''' Sends the command-status request through mobjBridge on the worker thread and parses the XML
    ''' reply into pobjCommandStatus. If this throws, e.Cancel is set, so the completion handler
    ''' sees e.Cancelled and skips the update.
    ''' </summary>
    Private Sub BgwCheckCommandStatus_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bgwCheckCommandStatus.DoWork
        Try
            Dim xmlResponse As String

            xmlResponse = mobjBridge.Request(BuildGetCommandStatusRequest())

            pobjCommandStatus.ParseXML(xmlResponse)

        Catch ex As Exception
            e.Cancel = True
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

    End Sub
    ''' <summary>
    ''' Copies each command-status row into its DeviceList row. When a command completes it starts
    ''' the next step. When the parallel-transfer slots are not all in use, it starts more devices.
    ''' </summary>
    Private Sub BgwCheckCommandStatus_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwCheckCommandStatus.RunWorkerCompleted
        Dim lintTotDownloading As Integer
        Dim ldrDeviceList As Utils_DS.DeviceListRow

        Try
            ' A cancelled poll or a missing StatusTable leaves every device row unchanged. An
            ' empty table reaches the Else branch, which starts the next device only when
            ' TransferType is 1.
            If Not e.Cancelled AndAlso pobjCommandStatus.StatusTable IsNot Nothing Then
                If pobjCommandStatus.StatusTable.Rows.Count > 0 Then

                    'Update the download status of the Device into the DeviceList DataSet
                    lintTotDownloading = 0

                    ldrDeviceList = Nothing

                    For Each rowInfo As DataSet_Info.dtCommandStatusRow In pobjCommandStatus.StatusTable.Rows
                        'Retrieve the Controller row from the Command Status
                        ldrDeviceList = GetDeviceListRow(p_ComunicationBusType, MobjControllerList.Utils_DS.DeviceList, rowInfo)

                        ' A status row that matches no device row is not applied to the grid. It
                        ' still counts toward the parallel total below.
                        If ldrDeviceList IsNot Nothing Then
                            With ldrDeviceList
                                'Update the action string related to the current row
                                'ADD PROGRESS STATUS
                                If InStr(rowInfo.StatusMessage, "progress", CompareMethod.Text) > 0 Then
                                    ' InStr is 1-based and returns 0 when the text is absent; it
                                    ' is case-insensitive here. Example: "Download in progress"
                                    ' with Progress 42 becomes "Download in progress, 42%". Both
                                    ' branches cut the text to 255 characters.
                                    .DownloadStatus = Strings.Left(rowInfo.StatusMessage & ", " & rowInfo.Progress.ToString _
                                    & "%", 255)

                                Else
                                    .DownloadStatus = Strings.Left(rowInfo.StatusMessage, 255)

                                End If
                                ' A command that has completed, failed, been cancelled or timed
                                ' out replaces the text with the final status from
                                ' GetDownloadStatus. Only a completed command on a device still in
                                ' Downloading goes on to the completion steps.
                                If rowInfo.CommandState = DataSet_Info.CommandStateEnum.CommandCompleted Or rowInfo.CommandState = DataSet_Info.CommandStateEnum.CommandFailed Or rowInfo.CommandState = DataSet_Info.CommandStateEnum.CommandCancelled Or rowInfo.CommandState = DataSet_Info.CommandStateEnum.CommandTimedOut Then
                                    .DownloadStatus = GetDownloadStatus(rowInfo.CommandState, p_ToolMode, .ActivateAfterTransfer)
                                    If rowInfo.CommandState = DataSet_Info.CommandStateEnum.CommandCompleted Then
                                        If .ProcessStatus = ProcessStatus.Downloading Then
                                            ' The Orig_ fields become the values now on the
                                            ' device. Later comparisons are then made against the
                                            ' newly written instance number and network settings.
                                            .Orig_InstNumber = .InstanceNumber
                                            .Orig_DHCPEnabled = .DHCPEnabled
                                            .Orig_IPAddress = .IPAddress
                                            .Orig_IPMask = .IPMask
                                            .Orig_IPRouter = .IPRouter

                                            .DownloadEndTime = Date.Now

                                            'Add the document into DownlodLog;
                                            pobjDownloadLog.TermDeviceDownloadLog(ldrDeviceList)

                                            If pobjControllerInfo.TransferType = 0 Then
                                                If p_controllersInfo.Count > 0 Then
                                                    'In list
                                                    SetMultiDowmloadingProp(p_controllersInfo, .ControllerNumber, .InstanceNumber, .MACAddress, False)
                                                    ' Multi-controller case: the controller is marked as
                                                    ' no longer downloading and its status is set to 5.
                                                    ' The next device starts only once
                                                    ' IsMultiDownloadingCompleted reports that the whole
                                                    ' list is done.
                                                    .ProcessStatus = 5

                                                    If IsMultiDownloadingCompleted(p_controllersInfo) Then
                                                        DownloadMultiDevices(p_CurrentDeviceModelName)
                                                    End If
                                                Else
                                                    'one controller
                                                    If pobjControllerInfo.LoadOperation.Select("oSelected = True AND isRequired = True").Count = 0 Then
                                                        ' Single-controller case: when no LoadOperation row
                                                        ' is both selected and required, the device is
                                                        ' marked with status 5 and the sequence moves on.
                                                        ' Otherwise bgwDownload is started again for this
                                                        ' controller.
                                                        .ProcessStatus = 5
                                                        DownloadMultiDevices(p_CurrentDeviceModelName)
                                                    Else
                                                        StartBackgroundWorker(bgwDownload)
                                                    End If
                                                End If
                                            Else
                                                .ProcessStatus = 5
                                            End If
                                        End If
                                    End If
                                End If
                            End With

                            ' AcceptChanges runs after each matched row, so status edits do not
                            ' stay pending. p_DeviceList is pointed at the same DeviceList table.
                            MobjControllerList.Utils_DS.DeviceList.AcceptChanges()
                            p_DeviceList = MobjControllerList.Utils_DS.DeviceList 'Push the new TransferType in other GLB Dataset
                            p_DeviceList.AcceptChanges()
                        End If


                        ' With TransferType 1, each row that is queued, executing, waiting,
                        ' re-routing or pressurizing the trunk counts as one active transfer. The
                        ' check uses the controller's TransferType, not a value on each row.
                        If pobjControllerInfo.TransferType = 1 Then
                            If rowInfo.CommandState = DataSet_Info.CommandStateEnum.CommandQueued Or rowInfo.CommandState = DataSet_Info.CommandStateEnum.CommandExecuting Or rowInfo.CommandState = DataSet_Info.CommandStateEnum.CommandWaiting Or rowInfo.CommandState = DataSet_Info.CommandStateEnum.CommandReRouting Or rowInfo.CommandState = DataSet_Info.CommandStateEnum.CommandPressurizingTrunk Then

                                lintTotDownloading = lintTotDownloading + 1
                            End If
                        End If
                    Next
                    If pobjControllerInfo.TransferType = 1 Then
                        ' One more device is started when the active count is below the configured
                        ' maximum. Example: with MaxNumbParallelDownload 4 and 3 active rows,
                        ' DownloadMultiDevices is called once on this poll.
                        If lintTotDownloading < pInitSettings.MaxNumbParallelDownload Then DownloadMultiDevices(p_CurrentDeviceModelName)
                    End If
                Else
                    'Chiama il runworkers per la procedura di download
                    If pobjControllerInfo.TransferType = 1 Then
                        DownloadMultiDevices(p_CurrentDeviceModelName)
                    End If
                End If
            End If

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)

        End Try

    End Sub
    ''' <summary>
    ''' Clears the downloading and stop flags and stops the two refresh timers, so no further status
    ''' polls update the rows. It then sets the status and title text for the mode and enables
    ''' TmrCheckResult.
    ''' </summary>
    Private Sub SetProcessAsCompleted()

        Try
            p_IsDownloading = False
            p_IsStopDownloading = False
            tmrRefreshUI.Enabled = False
            tmrRefreshDownloadStatus.Enabled = False

            ' Online-command mode and any other action type leave both labels unchanged. A write
            ' in read/write mode reuses the download wording for the status label.
            Select Case p_ToolMode
                Case EnuToolMode.TransferToDevice
                    ssStatusLabel.Text = "Download Operation(s) Completed"
                    lblTitle.Text = "Transfer to Controller(s) - Downloading Completed"

                Case EnuToolMode.TransferToComputer
                    ssStatusLabel.Text = "Upload Operation(s) Completed"
                    lblTitle.Text = "Transfer to Computer - Uploading Completed"

                Case EnuToolMode.ReadWriteAttribute
                    Select Case p_ToolActionType
                        Case EnuToolActionType.ReadAttribute
                            ssStatusLabel.Text = "Reading Process Completed"
                            lblTitle.Text = "Read/Write Attributes - Reading Completed"

                        Case EnuToolActionType.WriteAttribute
                            ssStatusLabel.Text = "Download Operation(s) Completed"
                            lblTitle.Text = "Read/Write Attributes - Writing Completed"
                    End Select

            End Select

            TmrCheckResult.Enabled = True

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, False)

        End Try
    End Sub

End Class
