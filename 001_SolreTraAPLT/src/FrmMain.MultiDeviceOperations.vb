' Runs multi-controller transfers, attribute reads and writes, and command runs for the main form,
' one device or one batch at a time. The device rows' ProcessStatus, Selected and Discovered
' columns act as the shared queue state. DownloadMultiDevices_Groups picks the next pending model
' group and calls DownloadMultiDevices. In multicast mode that method steps through p_PlannerList
' and calls back into the group method when the planners run out; otherwise it batches queued
' controllers and starts a worker or a direct transfer. Once no group is pending, unfinished rows
' are reset and handed to TmrRecoverProcess until the attempt limit is reached, after which files
' are activated and the run is completed. ReadWriteAttrMultiDevices and ApplyCommandMultiDevices
' start work for the first queued row and restore the UI when no queued row is left and their
' worker is idle; all methods catch exceptions and pass them to ErrHnd.
Imports System.ComponentModel
Imports System.Reflection
Imports SolreTra.APLT.Utils_DS
Imports SolreTra.Garvevex.DataAccess.Synchronization.Common
Imports SolreTra.Tools.Garvevex.DeviceMessaging
Imports SolreTra.Tools.Garvevex.Modeling.Control
Imports SolreTra.Tools.Useful


Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

#Region "Declare Global Variables"
#End Region

#Region "Form/Control Objects"

#End Region

#Region "Download Tool Methods"
    ''' <summary>
    ''' Finds the next pending model group and starts it. When no group is pending, it either
    ''' schedules a retry of unfinished devices or ends the run. Only the first group in ModelName
    ''' order whose ProcessStatus is 1 is started per call. DownloadMultiDevices can call back here
    ''' after the last planner in multicast mode, so the run walks the groups one by one.
    ''' </summary>
    Private Sub DownloadMultiDevices_Groups()
        Try
            ' Set once a group has been handed to DownloadMultiDevices; while it stays False, the
            ' completion and recovery part below runs.
            Dim isDownloadingGroup As Boolean = False

            'Check if any groups still need to be downloaded
            For Each drModelName As Utils_DS.DeviceGroupRow In p_DeviceGroup.Select("", "ModelName ASC")
                ' Cleared on every pass of the loop, including the pass that starts a group, so
                ' each group begins with an empty update list.
                p_ListOfUpdate.Clear()
                With drModelName
                    If (.ProcessStatus = 1) Then
                        p_CurrentDeviceModelName = .ModelName
                        ' The status is changed before the call because DownloadMultiDevices can
                        ' re-enter this method, and the loop only starts groups still at 1.
                        .ProcessStatus = SelectedGroupStatus.Downloading

                        DownloadMultiDevices(p_CurrentDeviceModelName)
                        isDownloadingGroup = True
                        ' At most one group is started per call.
                        Exit For
                    End If
                End With
            Next
            ' Commits the group status change made in the loop, so the table carries no pending
            ' edits.
            p_DeviceGroup.AcceptChanges()

            'Check if there is any controller that needs to be downloaded ------------------------------------------------
            If Not isDownloadingGroup Then
                ' From here no group is pending. The grid filter goes back to selected rows, and
                ' the downloading flags are cleared before the code decides between retry and
                ' completion.
                MobjControllerList.SetBindingSourceFilter("Selected = True")

                'Downloading process completed. Stop download -------------
                p_IsDownloading = False
                p_Update = Nothing
                p_DeviceList.AcceptChanges()

                'Recover process  ---
                Dim drWithErrors() As DataRow = p_DeviceList.Select("ProcessStatus < 5 AND Selected = True")
                If drWithErrors IsNot Nothing Then
                    If drWithErrors.Count > 0 Then
                        ' The unfinished rows are copied into their own table, edited there, and
                        ' brought back into p_DeviceList by Merge further down.
                        Using tbWithErrors As DataTable = drWithErrors.CopyToDataTable
                            ' A retry happens only while attempts remain. With MaxNumberOfAttempts
                            ' 3 and p_DownloadAttempt 2, the attempt becomes 3 and the rows are
                            ' queued again; if p_DownloadAttempt is already 3, the Else branch
                            ' ends the run with those rows still unfinished.
                            If tbWithErrors.Rows.Count > 0 AndAlso p_DownloadAttempt < pInitSettings.MaxNumberOfAttempts Then
                                p_DownloadAttempt = p_DownloadAttempt + 1
                                PopulateDeviceGroup()

                                'Reset process status
                                For Each dr As DataRow In tbWithErrors.Rows
                                    ' Each unfinished row gets status 0, an empty DownloadStatus
                                    ' and the new attempt number.
                                    dr("ProcessStatus") = 0
                                    dr("DownloadStatus") = ""
                                    dr("Attempt") = p_DownloadAttempt
                                Next
                                p_DeviceGroup.AcceptChanges()
                                tbWithErrors.AcceptChanges()
                                ' Merge carries the reset values into p_DeviceList. The next lines
                                ' push them into the controller list's table, which is the table
                                ' DownloadMultiDevices selects from.
                                p_DeviceList.Merge(tbWithErrors)
                                p_DeviceList.AcceptChanges()

                                MobjControllerList.Utils_DS.DeviceList.Merge(p_DeviceList)
                                MobjControllerList.Utils_DS.DeviceList.AcceptChanges()

                                ' The retry is not started here. The refresh timers stop and
                                ' TmrRecoverProcess is enabled, leaving the next pass to that
                                ' timer.
                                p_IsDownloading = False
                                tmrRefreshUI.Enabled = False
                                tmrRefreshDownloadStatus.Enabled = False
                                TmrRecoverProcess.Enabled = True
                            Else
                                'Downloading process has ended!
                                p_RecoverProcess = False
                                ' ActivateFilesAfterDownloading is an Async Sub, so it returns at
                                ' its first Await. SetProcessAsCompleted therefore runs while
                                ' activations can still be in progress.
                                ActivateFilesAfterDownloading()
                                SetProcessAsCompleted()
                            End If
                        End Using
                    Else
                        'Downloading process has ended!
                        ActivateFilesAfterDownloading()
                        ' Nothing is unfinished, so the run takes the same completion path without
                        ' touching p_RecoverProcess.
                        SetProcessAsCompleted()
                    End If
                    drWithErrors = Nothing
                End If
                'End of Recover process  ------------------------------------------
            End If
            'End of check if there is any controller that needs to be downloaded -------------------------------------------

        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Activates the files on each selected device that reached status 5 and has
    ''' ActivateAfterTransfer set. This only happens in multicast transfer-to-device mode. Devices
    ''' are handled one after another, and each activation is awaited before the next starts.
    ''' </summary>
    Private Async Sub ActivateFilesAfterDownloading()
        Try
            If pInitSettings.EnableMulticastDownload AndAlso p_ToolMode = EnuToolMode.TransferToDevice Then
                Dim lstDataRows() As DataRow = p_DeviceList.Select("ProcessStatus = 5 AND Selected = True AND ActivateAfterTransfer = True")

                If lstDataRows IsNot Nothing Then
                    For Each drDevice As DeviceListRow In lstDataRows
                        Try
                            ' The row's DeviceObject is cast to RemoteFieldDevice, and the inner
                            ' DeviceObject of that is what the activation call receives. A failed
                            ' cast throws and is caught for this device only.
                            Dim deviceToActivate = CType(drDevice.DeviceObject, RemoteFieldDevice)
                            Await ActivateDownloadedFiles_Async(deviceToActivate.DeviceObject)
                            ' The status text changes only when the activation returns without an
                            ' exception.
                            drDevice.DownloadStatus = "Download completed & Activated"
                        Catch ex As Exception
                            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, "SubmitPlannerSchedule_Async", "ERROR while sending 'SCHEDULE_SWITCHOVER_COMMAND': " & ex.Message, False)
                        End Try
                    Next
                    lstDataRows = Nothing
                End If

            End If

        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Starts the next unit of transfer work for modelName, or for every row with a non-empty
    ''' ModelName when modelName is empty. In multicast mode it loads the next planner and runs
    ''' BgwMulticastDownload; otherwise it builds a batch of queued controllers and starts one
    ''' worker or a direct transfer. Apart from re-entry through DownloadMultiDevices_Groups, each
    ''' call starts at most one batch or worker. When p_IsStopDownloading is set, it shows the
    ''' cancelled state instead.
    ''' </summary>
    Private Sub DownloadMultiDevices(Optional ByVal modelName As String = "")
        Try
            If Not p_IsStopDownloading Then
                Dim DR() As DataRow
                If modelName.Length > 0 Then
                    DR = MobjControllerList.Utils_DS.DeviceList.Select(String.Format("ModelName = '{0}'", modelName))
                Else
                    DR = MobjControllerList.Utils_DS.DeviceList.Select("ModelName <> ''")
                End If
                Dim isDownloading As Boolean = False

                ' p_controllersInfo holds the batch being built. It is emptied on every call, so a
                ' batch never carries controllers from an earlier call.
                p_controllersInfo.Clear()
                If (pInitSettings.EnableMulticastDownload AndAlso p_ToolMode = EnuToolMode.TransferToDevice) Then
                    ' p_DeviceList is replaced with a copy of the controller list's table.
                    ' DownloadMultiDevices_Groups later reads this copy to find unfinished rows.
                    p_DeviceList.Clear()
                    p_DeviceList.Merge(MobjControllerList.Utils_DS.DeviceList.Copy)
                    p_DeviceList.AcceptChanges()

                    pstrStatusLabel = "Downloading Controller(s)...   Attempt " & p_DownloadAttempt.ToString & "/" & pInitSettings.MaxNumberOfAttempts.ToString
                    ssStatusLabel.Text = pstrStatusLabel

                    tmrRefreshUI.Enabled = True
                    tmrRefreshDownloadStatus.Enabled = True
                    ShowWaitSignal(True)

                    ' The index moves forward before the range check. With the index at 0 and two
                    ' planners, it becomes 1 and planner 1 is loaded; the next call makes it 2,
                    ' which fails the check and hands control back to DownloadMultiDevices_Groups.
                    p_LoadPlannerIndex = p_LoadPlannerIndex + 1
                    p_Planner = Nothing

                    If p_LoadPlannerIndex >= 0 And p_LoadPlannerIndex < p_PlannerList.Count Then
                        p_Planner = p_PlannerList(p_LoadPlannerIndex)

                        ' p_IsDownloading is set only when a planner is actually started.
                        p_IsDownloading = True
                        ModUtility.StartBackgroundWorker(BgwMulticastDownload)
                    Else
                        DownloadMultiDevices_Groups()
                    End If
                Else
                    ' Counts the selected, discovered rows at status 3 for the same model. The
                    ' count caps the batch, so the batch starts once every eligible device is in
                    ' it, even when that is fewer than MaxNumbParallelDownload.
                    Dim NumbOfParralelConnections As Integer = GetNumbOfDevicesToLoad(MobjControllerList.Utils_DS.DeviceList, modelName)
                    ' nn counts passes over DR. There are at most two passes, 0 and 1, and the
                    ' second runs only when the first started nothing.
                    Dim nn As Integer = 0
                    Do
                        ' TransferToComputer gets a single pass, because the second pass serves
                        ' only rows deferred for a full or APL download.
                        If nn > 0 AndAlso p_ToolMode = EnuToolMode.TransferToComputer Then Exit Do
                        ' p_drDeviceList is not declared in this method. The loop therefore writes
                        ' into that outer variable, and after Exit For it still refers to the row
                        ' that was started.
                        For Each p_drDeviceList In DR
                            With p_drDeviceList
                                ' Only selected, discovered and queued rows are taken. Rows moved
                                ' to Downloading on the first pass are skipped on the second.
                                If .Selected = True And .Discovered = True And .ProcessStatus = CInt(ProcessStatus.InQueue) Then
                                    .Attempt = p_DownloadAttempt
                                    ' pobjControllerInfo is one object refilled from each row. The
                                    ' batch receives the results of ShallowCopy, not the object
                                    ' itself.
                                    pobjControllerInfo.UpdateFromDatarow(p_drDeviceList)

                                    ' A row for which ModifyCAFFile returns anything but 0 is
                                    ' skipped, and its status is left unchanged.
                                    If ModifyCAFFile(pobjControllerInfo, p_drDeviceList, MobjControllerList.dgvMain) = 0 Then
                                        Dim isIPControllerNotNeed2Change As Boolean = False
                                        ' VB's Or does not short-circuit, so
                                        ' IsIPControllerUpdateNeeded runs for every row, even in
                                        ' the exempt bus types and modes. If an IP change is
                                        ' needed and no exemption holds, the DHCP worker runs
                                        ' instead of a transfer.
                                        If IsIPControllerUpdateNeeded(p_drDeviceList) = False Or
                                            pobjControllerInfo.DHCPEnabledUpdated = True Or
                                            p_ComunicationBusType = EnuComunicationBusType.BACnet_MSTP Or
                                            p_ToolMode = EnuToolMode.TransferToComputer Or
                                            p_ToolMode = EnuToolMode.ReadWriteAttribute Then

                                            ' The instance number follows the same pattern. If it
                                            ' differs from Orig_InstNumber, has not been updated,
                                            ' and no exemption holds, bgwSetInstanceNumber runs
                                            ' first.
                                            If (pobjControllerInfo.InstanceNumber = pobjControllerInfo.Orig_InstNumber) Or
                                                pobjControllerInfo.InstanceNumberUpdated = True Or
                                                p_ComunicationBusType = EnuComunicationBusType.BACnet_MSTP Or
                                                p_ToolMode = EnuToolMode.TransferToComputer Or
                                                p_ToolMode = EnuToolMode.ReadWriteAttribute Then

                                                If p_ToolMode = EnuToolMode.TransferToDevice Then
                                                    'Check if the user wants to update IP Address only for the next operation
                                                    If pobjControllerInfo.TransferType = EnuTransferAPLAndGPL.Download Then
                                                        Dim myOperation As DataSet_Info.dtOperationRow
                                                        'Check Full Download operation "0"
                                                        myOperation = pobjControllerInfo.LoadOperation.FindByID(0)
                                                        If myOperation IsNot Nothing Then
                                                            If myOperation.IsRequired AndAlso
                                                               myOperation.oSelected = True Then
                                                                ' Once the flag is set, the later checks are
                                                                ' skipped, and the row stays queued without joining
                                                                ' p_controllersInfo.
                                                                isIPControllerNotNeed2Change = True
                                                            End If
                                                        End If

                                                        If Not isIPControllerNotNeed2Change Then
                                                            'Check APL Download operation "1"
                                                            myOperation = pobjControllerInfo.LoadOperation.FindByID(1)
                                                            If myOperation IsNot Nothing Then
                                                                If myOperation.IsRequired AndAlso
                                                                myOperation.oSelected = True Then
                                                                    isIPControllerNotNeed2Change = True
                                                                End If
                                                            End If
                                                        End If

                                                        If Not isIPControllerNotNeed2Change Then
                                                            'Check GPL Download operation "2"
                                                            myOperation = pobjControllerInfo.LoadOperation.FindByID(2)
                                                            If myOperation IsNot Nothing Then
                                                                If myOperation.IsRequired AndAlso myOperation.oSelected Then
                                                                    ' This controller joins the batch as an application
                                                                    ' load, and multi-downloading is flagged on its
                                                                    ' entry.
                                                                    pobjControllerInfo.OperationType = SolreTra.Garvevex.DataAccess.Synchronization.Common.OperationType.APPLICATION_LOADING
                                                                    pobjControllerInfo.MultiDowloading = True
                                                                    p_controllersInfo.Add(pobjControllerInfo.ShallowCopy)

                                                                    ' The status moves to Downloading as soon as the row
                                                                    ' is batched, before any worker starts.
                                                                    .ProcessStatus = CInt(ProcessStatus.Downloading)
                                                                    .DownloadStartTime = Date.Now
                                                                End If
                                                            End If
                                                        End If
                                                    Else
                                                        ' In TransferToDevice mode, transfer types other
                                                        ' than Download are batched as BACNET_UPLOAD.
                                                        pobjControllerInfo.OperationType = SolreTra.Garvevex.DataAccess.Synchronization.Common.OperationType.BACNET_UPLOAD
                                                        pobjControllerInfo.MultiDowloading = True
                                                        p_controllersInfo.Add(pobjControllerInfo.ShallowCopy)

                                                        .ProcessStatus = CInt(ProcessStatus.Downloading)
                                                        .DownloadStartTime = Date.Now
                                                    End If
                                                Else
                                                    ' Modes other than TransferToDevice, such as
                                                    ' TransferToComputer or ReadWriteAttribute, batch
                                                    ' the row as an Info operation.
                                                    pobjControllerInfo.OperationType = SolreTra.Garvevex.DataAccess.Synchronization.Common.OperationType.Info
                                                    pobjControllerInfo.MultiDowloading = True
                                                    p_controllersInfo.Add(pobjControllerInfo.ShallowCopy)

                                                    .ProcessStatus = CInt(ProcessStatus.Downloading)
                                                    .DownloadStartTime = Date.Now
                                                End If

                                                ' The batch starts when any of these holds: it
                                                ' reached MaxNumbParallelDownload; it reached the
                                                ' eligible count; the last row of DR was reached
                                                ' with something batched; or a deferred row is met
                                                ' on the second pass. For example, with a limit of
                                                ' 4, ten eligible rows start after the 4th row is
                                                ' added, and two eligible rows start after the 2nd.
                                                ' The last-row test is only reached if that row
                                                ' passed the filters above.
                                                If p_controllersInfo.Count >= pInitSettings.MaxNumbParallelDownload Or p_controllersInfo.Count >= NumbOfParralelConnections Or (p_controllersInfo.Count > 0 And p_drDeviceList Is DR.Last) Or (nn = 1 AndAlso isIPControllerNotNeed2Change) Then
                                                    If nn = 1 AndAlso isIPControllerNotNeed2Change Then
                                                        ' A deferred row is marked Downloading only when it
                                                        ' is the row that triggers the start.
                                                        .ProcessStatus = CInt(ProcessStatus.Downloading)
                                                        .DownloadStartTime = Date.Now
                                                    End If

                                                    ' TransferType is read from pobjControllerInfo,
                                                    ' which at this point holds the row that triggered
                                                    ' the start.
                                                    If pobjControllerInfo.TransferType = EnuTransferAPLAndGPL.Download Then
                                                        ModUtility.StartBackgroundWorker(bgwDownload)
                                                    Else
                                                        ' StartDownLoad receives the shared
                                                        ' pobjControllerInfo directly, so the status label,
                                                        ' timers and grid selection are set here rather than
                                                        ' by a worker.
                                                        pobjDownload.StartDownLoad(pobjControllerInfo)

                                                        Select Case p_ToolMode
                                                            Case EnuToolMode.TransferToDevice
                                                                pstrStatusLabel = "Downloading Controller(s)...   Attempt " & p_DownloadAttempt.ToString & "/" & pInitSettings.MaxNumberOfAttempts.ToString
                                                            Case EnuToolMode.TransferToComputer
                                                                pstrStatusLabel = "Uploading Controller(s)...   Attempt " & p_DownloadAttempt.ToString & "/" & pInitSettings.MaxNumberOfAttempts.ToString
                                                            Case EnuToolMode.ReadWriteAttribute
                                                                pstrStatusLabel = "Reading/Writing Attribute(s)"
                                                        End Select
                                                        tmrRefreshUI.Enabled = True
                                                        tmrRefreshDownloadStatus.Enabled = True
                                                        ShowWaitSignal(True)

                                                        ' Flags the command status for refresh, and the grid
                                                        ' selection moves to the row being transferred.
                                                        pobjCommandStatus.NeedRefresh = True
                                                        SelectDGVRowByBusType(p_ComunicationBusType, p_drDeviceList, MobjControllerList)
                                                    End If
                                                    isDownloading = True
                                                    ' Leaving the For loop with isDownloading set also
                                                    ' leaves the Do loop, so one start ends the call.
                                                    Exit For
                                                End If
                                            Else
                                                tmrRefreshUI.Enabled = True
                                                ShowWaitSignal(True)
                                                ' Only the instance-number worker is started, for
                                                ' this one row. No batch starts, and the row is not
                                                ' marked Downloading here.
                                                ModUtility.StartBackgroundWorker(bgwSetInstanceNumber)
                                                isDownloading = True

                                                Exit For
                                            End If
                                        Else
                                            tmrRefreshUI.Enabled = True
                                            ShowWaitSignal(True)
                                            ' Only the DHCP worker is started for this row, and
                                            ' again the row keeps its queued status.
                                            ModUtility.StartBackgroundWorker(BgwSetDHCPEnabled)
                                            isDownloading = True

                                            Exit For
                                        End If
                                    End If

                                End If
                            End With
                        Next
                        If isDownloading Then
                            Exit Do
                        End If
                        ' This point is reached only when the pass started nothing, so the
                        ' deferred rows get their chance on pass 1.
                        nn = nn + 1
                    Loop While nn <= 1
                End If

            Else
                ' On cancellation, p_IsStopDownloading is also reset, so the next run does not
                ' start out cancelled.
                p_IsDownloading = False
                p_IsStopDownloading = False
                lblDownloadCancelled.Text = ""
                lblDownloadCancelled.Visible = False
                tmrRefreshUI.Enabled = False
                ShowWaitSignal(False)
                btnPrevious.Enabled = True
                btnNext.Enabled = False
                BtnDownload.Enabled = False
                Select Case p_ToolMode
                    Case EnuToolMode.TransferToDevice
                        ssStatusLabel.Text = "Download Operation(s) Cancelled"
                        lblTitle.Text = "Transfer to Controller(s) - Downloading Process Cancelled"
                    Case EnuToolMode.TransferToComputer
                        ssStatusLabel.Text = "Upload Operation(s) Cancelled"
                        lblTitle.Text = "Transfer to Computer - Uploading Process Cancelled"
                    Case EnuToolMode.ReadWriteAttribute
                        ssStatusLabel.Text = "Read/Write Operation Cancelled"
                        lblTitle.Text = "Read/write Attributes - Read/Write Process Cancelled"
                End Select
                pstrStatusLabel = ssStatusLabel.Text
                ' The step log and the log file are closed before the result picture and the log
                ' button are shown.
                pobjDownloadLog.TermImportStepLog(-1, 0)
                pobjDownloadLog.TermLogFile()

                picResult.Visible = True
                btnShowLog.Visible = True
                MobjControllerList.EnableAllEditControl(True, False)
            End If
        Catch ex As Exception
            ' The wait signal is cleared on error so the form does not stay in its busy state.
            ShowWaitSignal(False)
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Counts the selected, discovered rows at ProcessStatus 3 in deviceList, optionally for one
    ''' model. It returns 0 when deviceList is Nothing or when building the view throws.
    ''' </summary>
    Private Function GetNumbOfDevicesToLoad(ByVal deviceList As Utils_DS.DeviceListDataTable, Optional ByVal modelName As String = "") As Integer
        GetNumbOfDevicesToLoad = 0
        Try
            If deviceList IsNot Nothing Then
                Dim strFilter As String = ""
                If modelName.Length > 0 Then
                    ' modelName goes into the filter inside single quotes. A name containing a
                    ' quote breaks the expression, which lands in the Catch and gives 0.
                    strFilter = "Selected = True AND Discovered = True AND ProcessStatus = 3 AND ModelName = '" & modelName & "'"
                Else
                    strFilter = "Selected = True AND Discovered = True AND ProcessStatus = 3"
                End If

                ' CurrentRows counts added, modified and unchanged rows by their current values
                ' and leaves out deleted ones. The MACAddress sort has no effect on the count.
                Dim DV As New DataView(deviceList, strFilter, "MACAddress", DataViewRowState.CurrentRows)
                If DV IsNot Nothing Then
                    GetNumbOfDevicesToLoad = DV.Count
                End If
            End If
        Catch ex As Exception
            GetNumbOfDevicesToLoad = 0
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Function

    ''' <summary>
    ''' Reads or writes attributes for one queued, selected, discovered row per call. When no such
    ''' row is left and bgwReadAttribute is idle, it shows the completed state and requeues the rows
    ''' through ResetForNewReadWriteAttributeAction. When p_IsStopDownloading is set, it shows the
    ''' cancelled state instead.
    ''' </summary>
    Private Sub ReadWriteAttrMultiDevices()
        Try
            Try
                If Not p_IsStopDownloading Then
                    Dim isDownload As Boolean = False

                    MobjControllerList.Utils_DS.DeviceList.AcceptChanges()
                    ' Only the first matching row is started, and p_drDeviceList keeps pointing at
                    ' it after Exit For.
                    For Each p_drDeviceList In MobjControllerList.Utils_DS.DeviceList.Rows
                        Dim dr As Utils_DS.DeviceListRow = p_drDeviceList
                        If dr.Selected = True And dr.Discovered = True Then
                            If dr.ProcessStatus = CInt(ProcessStatus.InQueue) Then
                                pobjControllerInfo.UpdateFromDatarow(p_drDeviceList)
                                ' When a device view type is set, every view column status is
                                ' reset to error before the next device is handled.
                                If p_DeviceViewType > 0 Then
                                    If p_dtViewColumn IsNot Nothing Then
                                        For Each drTemp As RefData_DS.tViewColumnRow In p_dtViewColumn.Rows
                                            drTemp.Status_ID = eStatusType.error
                                        Next
                                        p_dtViewColumn.AcceptChanges()
                                    End If
                                End If

                                ' Marking the row Downloading makes the next call skip it and move
                                ' to the next queued row.
                                dr.ProcessStatus = CInt(ProcessStatus.Downloading)
                                dr.DownloadStartTime = Date.Now

                                Select Case p_ToolActionType
                                    Case EnuToolActionType.ReadAttribute
                                        pstrStatusLabel = "Reading Attribute(s)"
                                    Case EnuToolActionType.WriteAttribute
                                        pstrStatusLabel = "Writing Attribute(s)"
                                End Select
                                dr.Status = pstrStatusLabel

                                ' Called after pobjControllerInfo has been filled from this row
                                ' and the row's Status text has been set.
                                ReadWriteDatarowColumn()
                                tmrRefreshUI.Enabled = True
                                ShowWaitSignal(True)

                                SelectDGVRowByBusType(p_ComunicationBusType, p_drDeviceList, MobjControllerList)
                                isDownload = True
                                Exit For
                            End If
                        End If
                    Next

                    If Not isDownload Then
                        ' While the worker is still busy nothing happens here, and the completed
                        ' state waits for a later call.
                        If Not bgwReadAttribute.IsBusy Then
                            'Reading/Writing process completed. Stop download
                            p_IsDownloading = False
                            p_IsStopDownloading = False
                            tmrRefreshUI.Enabled = False
                            ShowWaitSignal(False)
                            btnPrevious.Enabled = True
                            btnNext.Enabled = False
                            BtnDownload.Enabled = False
                            BtnUpload.Enabled = False
                            btnReadAttribute.Enabled = False
                            btnWriteAttribute.Enabled = False
                            Select Case p_ToolActionType
                                Case EnuToolActionType.ReadAttribute
                                    ssStatusLabel.Text = "Reading Process Completed"
                                    lblTitle.Text = "Read/Write Attributes - Reading Process Completed"
                                Case EnuToolActionType.WriteAttribute
                                    ssStatusLabel.Text = "Writing Process Completed"
                                    lblTitle.Text = "Read/Write Attributes - Writing Process Completed"
                            End Select

                            pobjDownloadLog.TermImportStepLog(-1, 0)
                            pobjDownloadLog.TermLogFile()

                            picResult.Visible = True
                            ' The log button is hidden on completion but shown on cancellation.
                            btnShowLog.Visible = False
                            MobjControllerList.EnableAllEditControl(True, True)
                            ' Runs after the UI is finalised, so the rows can be queued again for
                            ' another read or write.
                            ResetForNewReadWriteAttributeAction()
                        End If
                    End If
                Else
                    p_IsDownloading = False
                    p_IsStopDownloading = False
                    lblDownloadCancelled.Text = ""
                    lblDownloadCancelled.Visible = False
                    tmrRefreshUI.Enabled = False
                    ShowWaitSignal(False)
                    btnPrevious.Enabled = True
                    btnNext.Enabled = False
                    BtnDownload.Enabled = False
                    BtnUpload.Enabled = False
                    Select Case p_ToolActionType
                        Case EnuToolActionType.ReadAttribute
                            ssStatusLabel.Text = "Reading Process Cancelled"
                            lblTitle.Text = "Read/Write Attributes - Reading Process Cancelled"
                        Case EnuToolActionType.WriteAttribute
                            ssStatusLabel.Text = "Writing Process Cancelled"
                            lblTitle.Text = "Read/Write Attributes - Writing Process Cancelled"
                    End Select


                    pobjDownloadLog.TermImportStepLog(-1, 0)
                    pobjDownloadLog.TermLogFile()

                    picResult.Visible = True
                    btnShowLog.Visible = True
                    MobjControllerList.EnableAllEditControl(True, True)
                End If
            Catch ex As Exception
                ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message, False)
            End Try
        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the command chosen in each row's CmdAction, one queued, selected, discovered row per
    ''' call, through bgwApplyCommand. Completion is shown only when no such row is left and the
    ''' worker is idle.
    ''' </summary>
    Private Sub ApplyCommandMultiDevices()
        Try
            Try
                If Not p_IsStopDownloading Then
                    Dim isDownload As Boolean = False

                    MobjControllerList.Utils_DS.DeviceList.AcceptChanges()
                    For Each p_drDeviceList In MobjControllerList.Utils_DS.DeviceList.Rows
                        Dim dr As Utils_DS.DeviceListRow = p_drDeviceList
                        If dr.Selected = True And dr.Discovered = True Then
                            If dr.ProcessStatus = CInt(ProcessStatus.InQueue) Then
                                pobjControllerInfo.UpdateFromDatarow(p_drDeviceList)

                                dr.ProcessStatus = CInt(ProcessStatus.Downloading)
                                dr.DownloadStartTime = Date.Now

                                pstrStatusLabel = "Applying Command(s)"
                                dr.Status = pstrStatusLabel

                                ' p_ObjectInfo is shared across rows, so the reference fields are
                                ' cleared before each command is filled in.
                                p_ObjectInfo.AttributeName = ""
                                p_ObjectInfo.ObjectReference = ""
                                p_ObjectInfo.ObjectInstance = 0
                                p_ObjectInfo.PropertyEnumSet_ID = 0


                                ' CmdAction 0 sets only object type 0 and an empty data type.
                                ' Values 1 and 2 both target property 673 as a boolean, with
                                ' "true" and "false". Case 0, and any value outside 0 to 2, leaves
                                ' the PropertyID and PropertyValue of the previous row.
                                Select Case p_drDeviceList.CmdAction
                                    Case 0
                                        p_ObjectInfo.ObjectType_ID = 0
                                        p_ObjectInfo.PropertyDataType = ""
                                    Case 1
                                        p_ObjectInfo.ObjectType_ID = 1
                                        p_ObjectInfo.PropertyID = 673
                                        p_ObjectInfo.PropertyDataType = "boolean"
                                        p_ObjectInfo.PropertyValue = "true"
                                    Case 2
                                        p_ObjectInfo.ObjectType_ID = 2
                                        p_ObjectInfo.PropertyID = 673
                                        p_ObjectInfo.PropertyDataType = "boolean"
                                        p_ObjectInfo.PropertyValue = "false"
                                End Select

                                ' IsReady is set before bgwApplyCommand starts, once p_ObjectInfo
                                ' is fully filled.
                                p_ObjectInfo.IsReady = True
                                ModUtility.StartBackgroundWorker(bgwApplyCommand)
                                tmrRefreshUI.Enabled = True
                                ShowWaitSignal(True)

                                SelectDGVRowByBusType(p_ComunicationBusType, p_drDeviceList, MobjControllerList)
                                isDownload = True
                                Exit For
                            End If
                        End If
                    Next

                    If Not isDownload Then
                        If Not bgwApplyCommand.IsBusy Then
                            'Applying commands completed. Stop download
                            p_IsDownloading = False
                            p_IsStopDownloading = False
                            tmrRefreshUI.Enabled = False
                            ShowWaitSignal(False)
                            btnPrevious.Enabled = True
                            btnNext.Enabled = False
                            BtnDownload.Enabled = False
                            BtnUpload.Enabled = False
                            btnReadAttribute.Enabled = False
                            btnWriteAttribute.Enabled = False

                            ssStatusLabel.Text = "Applying Commands Completed"
                            lblTitle.Text = "Applying Commands - Process Completed"

                            pobjDownloadLog.TermImportStepLog(-1, 0)
                            pobjDownloadLog.TermLogFile()

                            picResult.Visible = True
                            btnShowLog.Visible = False
                            ' On completion only the CmdAction column becomes editable again,
                            ' while cancellation re-enables all edit controls.
                            MobjControllerList.dgvMain_CmdAction.ReadOnly = False
                        End If
                    End If
                Else
                    p_IsDownloading = False
                    p_IsStopDownloading = False
                    lblDownloadCancelled.Text = ""
                    lblDownloadCancelled.Visible = False
                    tmrRefreshUI.Enabled = False
                    ShowWaitSignal(False)
                    btnPrevious.Enabled = True
                    btnNext.Enabled = False
                    BtnDownload.Enabled = False
                    BtnUpload.Enabled = False
                    ssStatusLabel.Text = "Applying Commands Cancelled"
                    lblTitle.Text = "Applying Commands - Process Cancelled"


                    pobjDownloadLog.TermImportStepLog(-1, 0)
                    pobjDownloadLog.TermLogFile()

                    picResult.Visible = True
                    btnShowLog.Visible = True
                    MobjControllerList.EnableAllEditControl(True, False)
                End If
            Catch ex As Exception
                ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message, False)
            End Try
        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Puts rows left at Downloading back to InQueue and returns the wizard to actionStep, so the
    ''' same devices can be read or written again. Rows at any other status are left as they are.
    ''' </summary>
    Private Sub ResetForNewReadWriteAttributeAction()
        Try
            '1. Change status back to 3
            For Each dr As Utils_DS.DeviceListRow In MobjControllerList.Utils_DS.DeviceList.Rows
                If dr.ProcessStatus = CInt(ProcessStatus.Downloading) Then
                    dr.ProcessStatus = CInt(ProcessStatus.InQueue)
                End If
            Next
            ' Commits the status reset, so the rows carry no pending edits into the next action.
            MobjControllerList.Utils_DS.DeviceList.AcceptChanges()

            '2. Change to step 2 (actionStep)
            m_CurrentStep = ComTypes.enuSteps.actionStep
            MobjControllerList.CurrentStep = m_CurrentStep
            ' The Next button state comes from the controller list once its step has been updated.
            EnablePreviousNextFinishCancelButtons(MobjControllerList.EnableNextButton)
        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

#End Region

End Class
