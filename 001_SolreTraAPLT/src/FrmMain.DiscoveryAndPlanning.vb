' Runs the discovery and planning stage of the form. It rebuilds the DeviceList table from
' discovered devices and fetches controller info for new rows. It then groups the selected rows by
' model and takes each group, one row at a time, through info retrieval and action definition, and
' finally sets the status text and wizard buttons for the tool mode. The step methods share
' pobjControllerInfo, p_drDeviceList, the ProcessStatus column of the rows and groups,
' p_DeviceGroup and pstrStatusLabel. Each step handles at most one row, starts a background worker
' or thread, and returns; it moves on only when it is entered again. PopulateDeviceGroup must fill
' p_DeviceGroup before GetMultiControllersInfo_Groups walks it, and failures are reported through
' ErrHnd without being rethrown.
Option Explicit On
Option Strict On

Imports System.Reflection

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

#Region "Declarations"
#End Region

#Region "Threaded Subs - Delegate Handlers"


    ''' <summary>
    ''' Completion handler for discovery: rebuilds DeviceList from the discovered devices, then
    ''' restores the form's title, status bar, wait signal and discovery/stop buttons. attempts is
    ''' passed ByRef, so a retry inside the method raises the caller's counter too. An exception
    ''' outside the row-filling block still stops tmrRefreshUI, hides the wait signal and re-enables
    ''' discovery before ErrHnd reports it, so the form is not left in its busy state.
    ''' </summary>
    Private Sub GetDiscoveredDeviceListCompleted(discoveredDevices As List(Of DiscoveredDeviceInfo), ByRef attempts As Int32)
        Try

            'Revert Retry discovery on the next unit startup
            p_IsFirstTimeDiscovery = False
            If p_IsFirstTimeDiscovery = True AndAlso pInitSettings.EnableMulticastDownload = False Then
                p_IsFirstTimeDiscovery = False
                Call StartBackgroundWorker(bgwStartDeviceDiscoveryRequest)
                Exit Sub
            End If
            ' A Nothing or empty list leaves the existing table untouched and only sets the "No
            ' Device(s) Discovered." text; the title and button reset below run in both cases.
            If Not discoveredDevices Is Nothing AndAlso discoveredDevices.Count > 0 Then
                Try
                    ' Existing rows are dropped before refilling, so the grid shows only this
                    ' discovery's results; AcceptChanges commits the cleared table so no pending
                    ' row changes carry over.
                    If MobjControllerList.Utils_DS.DeviceList.Rows.Count > 0 Then
                        MobjControllerList.Utils_DS.DeviceList.Clear()
                        MobjControllerList.Utils_DS.DeviceList.AcceptChanges()
                    End If

                    ' RowIndex counts only devices that pass both filters, starting at 1: if the
                    ' first device is rejected and the next two are kept, they get 1 and 2.
                    Dim mintRow As Integer = 0
                    For Each dev As DiscoveredDeviceInfo In discoveredDevices
                        If dev IsNot Nothing Then
                            With dev
                                ' A device is listed only when its model is listable, its instance
                                ' number is positive, and it has a positive controller number or
                                ' MAC address; Nothing entries are skipped one line above.
                                If IsListableDevice(.ModelName) AndAlso .Instancenumber > 0 AndAlso (.ControllerNumber > 0 Or .MacAddress > 0) Then
                                    ' With an SA bus connection only the device whose MAC matches
                                    ' p_DeviceConnectedViaSABus is kept, and the IsNot Nothing
                                    ' check guards that comparison; without one, every device
                                    ' passing the first filter is listed.
                                    If (p_IsConnectedViaSABus = False) OrElse (p_IsConnectedViaSABus AndAlso p_DeviceConnectedViaSABus IsNot Nothing AndAlso p_DeviceConnectedViaSABus.MacAddress = .MacAddress) Then
                                        mintRow = mintRow + 1
                                        Dim drNEwDeviceListRow As Utils_DS.DeviceListRow
                                        drNEwDeviceListRow = MobjControllerList.Utils_DS.DeviceList.NewDeviceListRow
                                        drNEwDeviceListRow.RowIndex = mintRow
                                        ' The row is filled from the device before it is added, so
                                        ' the table never holds a half-filled row.
                                        Call UpdateDeviceListRow(drNEwDeviceListRow, dev)
                                        MobjControllerList.Utils_DS.DeviceList.AddDeviceListRow(drNEwDeviceListRow)
                                    End If
                                End If
                            End With
                        End If
                    Next

                Catch ex As Exception

                    ' On a failure while filling rows the method calls itself with the same list,
                    ' at most three extra times; since attempts is ByRef each nested call sees the
                    ' raised count, e.g. starting at 0 the retries run with 1, 2 and 3, and the
                    ' call holding 3 does not retry.
                    If attempts < 3 Then
                        attempts = attempts + 1
                        GetDiscoveredDeviceListCompleted(discoveredDevices, attempts)
                    End If

                End Try

                'Tell the grid to redraw itself with underlying data
                MobjControllerList.Utils_DS.DeviceList.AcceptChanges()
                ' The refresh follows AcceptChanges so the grid redraws from the committed rows.
                MobjControllerList.dgvMain.Refresh()

                MobjControllerList.EnableDeleteGetDeviceInfoButton(False)

                ' Only multicast download to devices sets the discovery status fields and the
                ' "Discovery completed" text.
                If pInitSettings.EnableMulticastDownload = True AndAlso p_ToolMode = EnuToolMode.TransferToDevice Then
                    pdiscoveryStatus = 2
                    pdiscoveryStatusDescr = "Discovery completed"
                    pstrStatusLabel = pdiscoveryStatusDescr
                End If
            Else
                pstrStatusLabel = "No Device(s) Discovered."
            End If

            ' A mode not listed here keeps whatever title was shown before.
            Select Case p_ToolMode
                Case EnuToolMode.TransferToDevice
                    lblTitle.Text = "Transfer to Device(s) - Connected"
                Case EnuToolMode.TransferToComputer
                    lblTitle.Text = "Transfer to Computer - Connected"
                Case EnuToolMode.ReadWriteAttribute
                    lblTitle.Text = "Read/write Attributes - Connected"
                Case EnuToolMode.OnlineCommand
                    lblTitle.Text = "Online Commands - Connected"
            End Select

            ' When devices were found outside multicast download, pstrStatusLabel was not changed
            ' above and still holds its earlier text.
            ssStatusLabel.Text = pstrStatusLabel

            'Stop the updating to the UI (Stop the progress signal)
            tmrRefreshUI.Enabled = False

            'Hide the wait signal and cancel buttons
            ShowWaitSignal(False)

            'UDT 133638
            'ShowWaitSignal varies depending on timer state.
            MobjControllerList.IsValidDeviceListData(True, p_ToolMode = EnuToolMode.TransferToDevice)
            ' Discovery can be started again and Stop is disabled; p_ProcessStep becomes 4 only on
            ' this successful path, the Catch leaves it unchanged.
            MobjControllerList.btnDiscovery.Enabled = True
            MobjControllerList.btnStop.Enabled = False
            p_ProcessStep = 4
            EnableControl()

        Catch ex As Exception

            'Stop the updating to the UI
            tmrRefreshUI.Enabled = False

            'Hide the wait signal and cancel buttons
            ShowWaitSignal(False)
            'UDT 133638
            'ShowWaitSignal varies depending on timer state.
            MobjControllerList.IsValidDeviceListData(True, p_ToolMode = EnuToolMode.TransferToDevice)
            MobjControllerList.btnDiscovery.Enabled = True
            MobjControllerList.btnStop.Enabled = False

            EnableControl()

            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message, False)

        End Try
    End Sub

    'UDT 132256 - 14-Aug-2015
    'Subprocess to get Device Info for instance numbers (controllers) which have been discovered.
    'called only in Download and upload mode.
    Private Sub GetDiscoveredDeviceInfo()
        ' Walks every row that is discovered but has no controller info yet, copies its fields
        ' into the shared pobjControllerInfo, fetches info synchronously, and writes the results
        ' back only when IsValidData comes back True. Rows that fail keep ControllerInfoRetrieved
        ' False and match the same test on the next call.
        Try

            'Verify if we have discovered devices that haven’t retrieve information yet
            For Each p_drDeviceList In MobjControllerList.Utils_DS.DeviceList.Rows
                ' The loop variable is the field p_drDeviceList, so afterwards it still refers to
                ' the last row visited, and every row in turn reuses the one pobjControllerInfo
                ' object.
                With p_drDeviceList
                    'access the datasets of the strongly typed dataset
                    If .Discovered = True And .ControllerInfoRetrieved = False Then
                        pobjControllerInfo.DeviceName = .DeviceName
                        pobjControllerInfo.MacAddress = .MACAddress
                        pobjControllerInfo.IPAddress = .IPAddress
                        pobjControllerInfo.IPMask = .IPMask
                        pobjControllerInfo.IPRouter = .IPRouter
                        ' RouterMacAddress is reset to 0 for each row so a value from the previous
                        ' device is not carried into this request.
                        pobjControllerInfo.RouterMacAddress = 0
                        pobjControllerInfo.InstanceNumber = .InstanceNumber
                        pobjControllerInfo.ControllerNumber = .ControllerNumber
                        pobjControllerInfo.Orig_InstNumber = .Orig_InstNumber
                        pobjControllerInfo.ActivateAfterTransfer = .ActivateAfterTransfer
                        pobjControllerInfo.EnableLogicWhenActivated = .EnableLogicWhenActivated
                        pobjControllerInfo.DeviceObject = .DeviceObject
                        '20171212
                        pobjControllerInfo.Orig_DHCPEnabled = .Orig_DHCPEnabled
                        pobjControllerInfo.Orig_IPAddress = .Orig_IPAddress
                        pobjControllerInfo.Orig_IPMask = .Orig_IPMask
                        pobjControllerInfo.Orig_IPRouter = .Orig_IPRouter


                        'get valid device info for this device instance
                        pobjControllerInfo.IsValidData = False

                        'UDT-136862
                        If (pInitSettings.EnableMulticastDownload = True AndAlso p_ToolMode = EnuToolMode.TransferToDevice) Then
                            ' In multicast download the async fetch is waited on here with
                            ' GetAwaiter().GetResult(), which blocks until the task ends and
                            ' rethrows its exception unwrapped; the call takes no argument and
                            ' pobjControllerInfo has already been filled above.
                            GetControllerInfo_Async().GetAwaiter().GetResult()
                        Else
                            GetControllerInfo(pobjControllerInfo)
                        End If

                        If pobjControllerInfo.IsValidData = True Then
                            .ControllerInfoRetrieved = True
                            .StatusCode = pobjControllerInfo.JALBERIOSystemStatus
                            .Status = pobjControllerInfo.JALBERIOSystemStatusDescription
                            .ACSVersion = pobjControllerInfo.ASCversion
                            .DMCSVersion = pobjControllerInfo.DMCSversion
                            .Orig_IPMask = pobjControllerInfo.Orig_IPMask
                            ' Mask and router are taken from the controller only when the row has
                            ' none, so values already in the row are kept; the Orig_ values are
                            ' always overwritten.
                            If .IPMask.Length = 0 Then
                                .IPMask = pobjControllerInfo.IPMask
                            End If
                            .Orig_IPRouter = pobjControllerInfo.Orig_IPRouter
                            If .IPRouter.Length = 0 Then
                                .IPRouter = pobjControllerInfo.IPRouter
                            End If
                            .BootCodeVersion = pobjControllerInfo.BootCodeVersion
                            .MainCodeVersion = pobjControllerInfo.FirmwareVersion
                            ' The controller's MAC is used only when the row had 0 and the
                            ' controller reports a positive value.
                            If .MACAddress = 0 AndAlso pobjControllerInfo.MacAddress > 0 Then .MACAddress = pobjControllerInfo.MacAddress
                            .DeviceObject = pobjControllerInfo.DeviceObject

                        End If
                    End If

                End With
            Next
            ' Commits all row edits after the loop; an exception inside the loop skips this and
            ' goes to ErrHnd.
            MobjControllerList.Utils_DS.DeviceList.AcceptChanges()

        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds p_DeviceGroup as one row per distinct ModelName among the selected DeviceList rows,
    ''' each added with a zero second value. GetMultiControllersInfo_Groups walks these rows, so it
    ''' needs this table built first.
    ''' </summary>
    Private Sub PopulateDeviceGroup()
        Try

            ' The table is created once; later calls clear and refill the same table, so repeated
            ' calls do not pile up groups.
            If p_DeviceGroup Is Nothing Then p_DeviceGroup = New Utils_DS.DeviceGroupDataTable


            'Clear the content of the list
            p_DeviceGroup.Clear()


            'UDT 120080
            Dim drControllers As DataRow() = MobjControllerList.Utils_DS.DeviceList.Select("Selected = True")

            'Create a list containing Models of the devices
            Dim results = From d In drControllers
                          Select d("ModelName") Distinct

            ' Distinct compares the ModelName values, so selected rows of models A, A and B give
            ' two groups, A and B.
            If results IsNot Nothing Then
                For Each strModelName As String In results
                    p_DeviceGroup.AddDeviceGroupRow(strModelName, CShort(0))
                Next strModelName
            End If

        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    'UDT 120080
    'subprocess to get info for instance numbers (controllers) grouped by device model
    'used in download, upload, read/write attribute and online command
    'uses the p_DeviceGroup dataset to GetControllersInfo by model name
    Private Sub GetMultiControllersInfo_Groups()
        ' Advances planning by one model group per call: it takes the first group, in ascending
        ' ModelName order, whose ProcessStatus is 0, marks it 1, passes it to
        ' GetMultiControllersInfo and returns. When no group is left it ends planning. It then
        ' resets the grid filter to selected rows, counts the rows still eligible, and sets the
        ' status text and wizard buttons for the tool mode.
        Try

            Dim bolFoundUnProcessedGroup As Boolean = False

            ' Step 5 and p_IsPlanning True are set on every call, including the last, which then
            ' sets p_IsPlanning False and step 6.
            p_ProcessStep = 5
            p_IsPlanning = True

            ' Sorting by ModelName fixes the group order regardless of how rows were inserted.
            For Each drDeviceGroup As Utils_DS.DeviceGroupRow In p_DeviceGroup.Select("", "ModelName ASC")   'UDT-135619
                With drDeviceGroup
                    'Find a ProcessStatus = 0 is not yet processed
                    If .ProcessStatus = 0 Then
                        p_CurrentDeviceModelName = .ModelName

                        'Start processing this group
                        .ProcessStatus = 1


                        'group's InstanceNumbers info
                        GetMultiControllersInfo(p_CurrentDeviceModelName)

                        'Found a ProcessStatus = 0 to be processed
                        bolFoundUnProcessedGroup = True
                        ' Only one group is started per call; the next one is reached when
                        ' GetMultiControllersDownloadActions calls back here after the current
                        ' group has no rows left.
                        Exit For
                    End If
                End With
            Next

            ' Commits the group's ProcessStatus change so the next call skips it.
            p_DeviceGroup.AcceptChanges()

            'Finished with 'Read Groups Info Process
            If Not bolFoundUnProcessedGroup Then
                p_IsPlanning = False
                MobjControllerList.SetBindingSourceFilter("Selected = True")

                If pInitSettings.EnableMulticastDownload AndAlso p_ToolMode = EnuToolMode.TransferToDevice Then
                    'UDT 136862 - 06-Jun-2017
                    Dim iNumberOfControllersForGrouping As Integer = MobjControllerList.Utils_DS.DeviceList.Select("Selected = True AND Discovered = True and ProcessStatus > 0").Count()
                    'UDT 132256
                    If iNumberOfControllersForGrouping > 0 Then
                        ' When this returns False, Finish stays disabled and the message box says
                        ' controllers of different generations cannot be downloaded together.
                        If MobjControllerList.IsConsistentTransferType = True Then
                            'UDT 136862 - 06-Jun-2017
                            pstrStatusLabel = "Ready for downloading"
                            ssStatusLabel.Text = pstrStatusLabel
                            ' "YNYYNNNN" enables Previous, Finish and Cancel and disables Next and
                            ' the four action buttons; in recovery mode the buttons are left as
                            ' they are.
                            If p_RecoverProcess = False Then EnablePreviousNextFinishCancelButtons("YNYYNNNN")
                        Else
                            Dim strMessage As String
                            'UDT 136862 - 06-Jun-2017
                            pstrStatusLabel = "Invalid list of controller(s)"
                            ssStatusLabel.Text = pstrStatusLabel
                            ' "YNNYNNNN" leaves only Previous and Cancel enabled, so no transfer
                            ' can be started.
                            If p_RecoverProcess = False Then EnablePreviousNextFinishCancelButtons("YNNYNNNN")
                            strMessage = "It is not possible to download controllers of different 'generations' toghether."
                            strMessage &= ControlChars.CrLf & ControlChars.CrLf & "Please, select only controllers belonging to the same 'generation' and try again."
                            MsgBox(strMessage, MsgBoxStyle.Exclamation, "Cannot Donwload.")
                        End If

                    Else

                        'UDT 136862 - 06-Jun-2017
                        pstrStatusLabel = "No controller(s) to download"
                        ssStatusLabel.Text = pstrStatusLabel

                        If p_RecoverProcess = False Then EnablePreviousNextFinishCancelButtons("YNNYNNNN")

                    End If
                    MobjControllerList.tsbExport.Enabled = True

                    p_ProcessStep = 6
                    ' In recovery mode the button changes above are skipped and TmrRecoverProcess2
                    ' is enabled instead; p_ProcessStep 6 is set either way.
                    If p_RecoverProcess = True Then TmrRecoverProcess2.Enabled = True

                Else
                    'UDT 136549
                    tmrRefreshUI.Enabled = False
                    'UDT 133638
                    'ShowWaitSignal varies depending on timer state.
                    ShowWaitSignal(False)

                    'UDT 136862
                    Dim iNumberOfControllersForGrouping As Integer = MobjControllerList.Utils_DS.DeviceList.Select("Selected = True AND Discovered = True and ProcessStatus > 0").Count()
                    'UDT 136862 - 06-Jun-2017
                    If iNumberOfControllersForGrouping > 0 Then
                        ' Each mode enables its own action button by position: upload gets 7,
                        ' read/write gets 5 and 6, online commands get 8, and download gets Finish
                        ' only when the transfer type is consistent.
                        Select Case p_ToolMode
                            Case EnuToolMode.TransferToDevice

                                If MobjControllerList.IsConsistentTransferType = True Then
                                    'UDT 136549
                                    pstrStatusLabel = "Ready for downloading"
                                    ssStatusLabel.Text = pstrStatusLabel
                                    If p_RecoverProcess = False Then EnablePreviousNextFinishCancelButtons("YNYYNNNN")
                                Else
                                    Dim strMessage As String
                                    'UDT 136549
                                    pstrStatusLabel = "Invalid list of controller(s)"
                                    ssStatusLabel.Text = pstrStatusLabel
                                    If p_RecoverProcess = False Then EnablePreviousNextFinishCancelButtons("YNNYNNNN")
                                    strMessage = "It is not possible to download controllers of different 'generations' toghether."
                                    strMessage &= ControlChars.CrLf & ControlChars.CrLf & "Please, select only controllers belonging to the same 'generation' and try again."
                                    MsgBox(strMessage, MsgBoxStyle.Exclamation, "Cannot Donwload.")
                                End If


                            Case EnuToolMode.TransferToComputer
                                'UDT 136549
                                pstrStatusLabel = "Ready for uploading"
                                ssStatusLabel.Text = pstrStatusLabel
                                If p_RecoverProcess = False Then EnablePreviousNextFinishCancelButtons("YNNYNNYN")

                            Case EnuToolMode.ReadWriteAttribute
                                'UDT 136549
                                pstrStatusLabel = "Ready for reading/writing attributes"
                                ssStatusLabel.Text = pstrStatusLabel
                                If p_RecoverProcess = False Then EnablePreviousNextFinishCancelButtons("YNNYYYNN")

                            Case EnuToolMode.OnlineCommand
                                'UDT 136549
                                pstrStatusLabel = "Ready for applying commands"
                                ssStatusLabel.Text = pstrStatusLabel
                                If p_RecoverProcess = False Then EnablePreviousNextFinishCancelButtons("YNNYNNNY")

                        End Select
                    Else
                        ' With no eligible rows only the status text depends on the mode; every
                        ' mode then gets "YNNYNNNN".
                        Select Case p_ToolMode
                            Case EnuToolMode.TransferToDevice
                                'UDT 136549
                                pstrStatusLabel = "No controller(s) to download"

                            Case EnuToolMode.TransferToComputer
                                'UDT 136549
                                pstrStatusLabel = "No controller(s) to upload"

                            Case EnuToolMode.ReadWriteAttribute
                                'UDT 136549
                                pstrStatusLabel = "No controller(s) to read/write"

                            Case EnuToolMode.OnlineCommand
                                'UDT 136549
                                pstrStatusLabel = "No controller(s) to command"

                        End Select
                        'UDT 136862 - 15-Jun-2017
                        ssStatusLabel.Text = pstrStatusLabel
                        If p_RecoverProcess = False Then EnablePreviousNextFinishCancelButtons("YNNYNNNN")
                    End If

                    MobjControllerList.tsbExport.Enabled = True
                    p_ProcessStep = 6
                    If p_RecoverProcess = True Then TmrRecoverProcess2.Enabled = True
                End If
            End If

        Catch ex As Exception
            'UDT 131985
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub
    'subprocess to get info for instance numbers (controllers) previously discovered
    'used in download, upload, read/write attribute and online command
    Private Sub GetMultiControllersInfo(Optional modelName As String = "")
        ' Handles at most one row per call. Among rows of the given model, or all rows with a
        ' model name when modelName is empty, it takes the first selected row with ProcessStatus
        ' 0, copies it into pobjControllerInfo, marks it 1, starts bgwGetControllerInfo and
        ' returns. When no such row remains it clears p_InstanceNumbersAndCafs and moves to
        ' GetMultiControllersDownloadActions for the same model.
        Try

            Dim bolFoundUnProcessedControl As Boolean = False

            'UDT 126671
            'UDT 120080
            Dim drControllers As DataRow()
            'UDT 126671 - Sort by InstanceNumber
            If modelName.Length > 0 Then
                ' Single quotes are doubled for the DataTable filter syntax, so a model named A'B
                ' gives the filter ModelName = 'A''B' instead of breaking the expression.
                drControllers = MobjControllerList.Utils_DS.DeviceList.Select(String.Format("ModelName = '{0}'", Replace(modelName, "'", "''")))
            Else
                drControllers = MobjControllerList.Utils_DS.DeviceList.Select("ModelName <> ''")
            End If
            ' p_drDeviceList is the shared field; after Exit For it still points at the row whose
            ' worker was just started.
            For Each p_drDeviceList In drControllers
                With p_drDeviceList

                    If .Selected = True Then

                        'Find a ProcessStatus = 0 is not yet processed
                        If .ProcessStatus = 0 Then
                            If (p_ToolMode = EnuToolMode.TransferToDevice) Or (p_ToolMode = EnuToolMode.TransferToComputer) Then
                                'UDT 131866 
                                p_drDeviceList.LoadActionDisplay = "Getting info..."
                                If pInitSettings.EnableMulticastDownload = True Then
                                    ' IIf returns Object, hence the ToString; the attempt suffix
                                    ' appears only from the second attempt, e.g. p_DownloadAttempt
                                    ' 2 with MaxNumberOfAttempts 3 gives "Getting info...
                                    ' Attempt 2/3".
                                    pstrStatusLabel = "Getting info..." & IIf(p_DownloadAttempt > 1, "   Attempt " & p_DownloadAttempt.ToString() & "/" & pInitSettings.MaxNumberOfAttempts.ToString(), "").ToString()
                                Else
                                    pstrStatusLabel = p_drDeviceList.DeviceName & ": getting info..." & IIf(p_DownloadAttempt > 1, "   Attempt " & p_DownloadAttempt.ToString() & "/" & pInitSettings.MaxNumberOfAttempts.ToString(), "").ToString()
                                End If

                            Else
                                p_drDeviceList.LoadActionDisplay = "Validating..."
                                pstrStatusLabel = p_drDeviceList.DeviceName & ": validating..."
                            End If

                            ' In multicast mode with tool mode 0, a row whose info was already
                            ' retrieved skips the fetch and goes straight to ProcessStatus 2 with
                            ' the current attempt, and the loop continues to the next row without
                            ' starting a worker.
                            If (pInitSettings.EnableMulticastDownload = True AndAlso p_ToolMode = 0 AndAlso .ControllerInfoRetrieved = True) Then
                                .ProcessStatus = 2
                                .Discovered = True
                                .Attempt = p_DownloadAttempt
                            Else

                                pobjControllerInfo.DeviceName = .DeviceName
                                pobjControllerInfo.MacAddress = .MACAddress
                                pobjControllerInfo.IPAddress = .IPAddress
                                pobjControllerInfo.IPMask = .IPMask
                                pobjControllerInfo.IPRouter = .IPRouter
                                pobjControllerInfo.RouterMacAddress = 0
                                pobjControllerInfo.InstanceNumber = .InstanceNumber
                                pobjControllerInfo.ControllerNumber = .ControllerNumber
                                pobjControllerInfo.Orig_InstNumber = .Orig_InstNumber
                                pobjControllerInfo.ActivateAfterTransfer = .ActivateAfterTransfer
                                pobjControllerInfo.EnableLogicWhenActivated = .EnableLogicWhenActivated
                                pobjControllerInfo.DeviceObject = .DeviceObject
                                '20171212
                                pobjControllerInfo.Orig_DHCPEnabled = .Orig_DHCPEnabled
                                pobjControllerInfo.Orig_IPAddress = .Orig_IPAddress
                                pobjControllerInfo.Orig_IPMask = .Orig_IPMask
                                pobjControllerInfo.Orig_IPRouter = .Orig_IPRouter
                                ' The row is marked 1 before the worker starts, so re-entering
                                ' this method skips it even if the worker has not finished.
                                .ProcessStatus = 1  'Start processing this instance number
                                'UDT 117999 
                                Call StartBackgroundWorker(bgwGetControllerInfo)

                                'Found a ProcessStatus = 0 to be processed
                                bolFoundUnProcessedControl = True
                                ' Stopping after one started worker means rows are fetched one
                                ' after another, never in parallel from this method.
                                Exit For
                            End If
                        End If
                    End If
                End With
            Next
            ' Commits the ProcessStatus, Discovered and Attempt changes made above.
            MobjControllerList.Utils_DS.DeviceList.AcceptChanges()

            'Finished with 'Read Info Process
            If Not bolFoundUnProcessedControl Then
                ' Cleared before the actions step runs for this model.
                p_InstanceNumbersAndCafs.Clear()

                'UDT 120080
                GetMultiControllersDownloadActions(modelName)
            End If

        Catch ex As Exception
            'UDT 131985
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub
    'UDT 120080
    'subprocess to get Actions for instance numbers (controllers) previously discovered
    'used in download, upload, read/write attribute and online command
    Private Sub GetMultiControllersDownloadActions(Optional modelName As String = "")
        ' Second step per model: finds the first selected, discovered row of the model whose
        ' StatusCode is 6 or 11 and whose ProcessStatus is 2, and starts the work for the current
        ' tool mode on it. When none is left it either starts BgwCalculatePlan in multicast
        ' download, or clears p_InstanceNumbersAndCafs and returns to
        ' GetMultiControllersInfo_Groups for the next model. That closes the loop group, info,
        ' actions, group.
        Try

            Dim bolFoundUnProcessedControl As Boolean = False
            Dim drDeviceList As DataRow()
            'UDT 126671 - Sort by InstanceNumber
            drDeviceList = MobjControllerList.Utils_DS.DeviceList.Select(String.Format("ModelName = '{0}' AND Selected = True AND Discovered = True", Replace(modelName, "'", "''")))

            'UDT 126671
            For Each p_drDeviceList In drDeviceList
                ' The Selected and Discovered checks repeat the filter; rows with another
                ' StatusCode or a ProcessStatus other than 2 are passed over and never started
                ' here.
                With p_drDeviceList
                    'UDT 133039
                    'Just to be sure...
                    If .Selected = True AndAlso .Discovered = True AndAlso (.StatusCode = 6 Or .StatusCode = 11) Then
                        'Find a ProcessStatus = 2 to build downloading list
                        If .ProcessStatus = 2 Then
                            'UDT 131985

                            Select Case p_ToolMode
                                Case EnuToolMode.TransferToDevice
                                    p_drDeviceList.LoadActionDisplay = "Defining..."
                                    If pInitSettings.EnableMulticastDownload = True Then
                                        pstrStatusLabel = "Defining code to download..." & IIf(p_DownloadAttempt > 1, "   Attempt " & p_DownloadAttempt.ToString() & "/" & pInitSettings.MaxNumberOfAttempts.ToString(), "").ToString()

                                    Else
                                        pstrStatusLabel = p_drDeviceList.DeviceName & ": defining code to download..."
                                    End If
                                    ssStatusLabel.Text = pstrStatusLabel
                                    ' The row is loaded into pobjControllerInfo before
                                    ' ModifyCAFFile and the started work read it.
                                    pobjControllerInfo.UpdateFromDatarow(p_drDeviceList)


                                    ' A return of 0 lets the download continue; any other value
                                    ' marks the row -99.
                                    If ModifyCAFFile(pobjControllerInfo, p_drDeviceList, MobjControllerList.dgvMain) = 0 Then

                                        ' Multicast builds the controller list in a background
                                        ' worker; otherwise two threads are started and this
                                        ' method returns without waiting for either.
                                        If pInitSettings.EnableMulticastDownload And p_ToolMode = EnuToolMode.TransferToDevice Then
                                            Call StartBackgroundWorker(BgwBuildControllerList)
                                        Else
                                            'Turn on the timer used to cancel Getting Code Download alternatives.
                                            TmrCancelGetDowloadingActions.Enabled = True

                                            m_GetDowloadingActionsThread = New Threading.Thread(AddressOf GetDownloadActions)
                                            m_GetDowloadingActionsThread.Start()

                                            m_GetDowloadingActionsCHKThread = New Threading.Thread(AddressOf GetDownloadActionsCHK)
                                            m_GetDowloadingActionsCHKThread.Start()
                                        End If

                                    Else
                                        ' Setting -99 takes the row out of the ProcessStatus = 2
                                        ' search, so the recursive call below moves on to the next
                                        ' row instead of retrying this one; it also drops the row
                                        ' from the later ProcessStatus > 0 counts.
                                        p_drDeviceList.ProcessStatus = -99
                                        p_drDeviceList.LoadActionDisplay = "NO ACTIONS (unable to update CAF file)"
                                        pstrStatusLabel = p_drDeviceList.DeviceName & ": unable to update CAF file."
                                        GetMultiControllersDownloadActions(modelName)
                                    End If


                                ' Upload, read/write and online command all load the row and start
                                ' bgwGetControllerPackage; these modes have no CAF step.
                                Case EnuToolMode.TransferToComputer
                                    pstrStatusLabel = p_drDeviceList.DeviceName & ": validating"
                                    pobjControllerInfo.UpdateFromDatarow(p_drDeviceList)
                                    Call StartBackgroundWorker(bgwGetControllerPackage)

                                Case EnuToolMode.ReadWriteAttribute
                                    'No CAF File to retrieve. 
                                    'find one controller ready to be validated
                                    pstrStatusLabel = p_drDeviceList.DeviceName & ": validating"
                                    pobjControllerInfo.UpdateFromDatarow(p_drDeviceList)
                                    Call StartBackgroundWorker(bgwGetControllerPackage)

                                Case EnuToolMode.OnlineCommand
                                    'No CAF File to retrieve. 
                                    'find one controller ready to be validated
                                    pstrStatusLabel = p_drDeviceList.DeviceName & ": validating"
                                    pobjControllerInfo.UpdateFromDatarow(p_drDeviceList)
                                    Call StartBackgroundWorker(bgwGetControllerPackage)

                            End Select

                            'Found a ProcessStatus = 2 to be processed
                            bolFoundUnProcessedControl = True
                            ' One row per call, as in GetMultiControllersInfo; the next row is
                            ' reached only when this method runs again.
                            Exit For
                        End If
                    End If
                End With
            Next
            ' Commits row changes such as LoadActionDisplay and a -99 status.
            MobjControllerList.Utils_DS.DeviceList.AcceptChanges()

            'Finished with 'Read Info Process
            If Not bolFoundUnProcessedControl Then
                ' And evaluates both sides, which gives the same result as AndAlso here.
                If pInitSettings.EnableMulticastDownload And p_ToolMode = EnuToolMode.TransferToDevice Then
                    ' Multicast download plans all rows at once in BgwCalculatePlan and does not
                    ' return to the group loop from here.
                    Call StartBackgroundWorker(BgwCalculatePlan)
                Else
                    p_InstanceNumbersAndCafs.Clear()
                    ' Re-entering the group step starts the next unprocessed model or, when all
                    ' are done, finishes planning.
                    GetMultiControllersInfo_Groups()
                End If

            End If

        Catch ex As Exception
            'UDT 131985
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub
    ''' <summary>
    ''' Runs on its own thread beside GetDownloadActions: resets m_numbOfCHK to 0 and enables
    ''' TmrCancelGetDowloadingActions again.
    ''' </summary>
    Private Sub GetDownloadActionsCHK()
        m_numbOfCHK = 0
        TmrCancelGetDowloadingActions.Enabled = True
    End Sub
    'UDT 122317
    'enable/disable the Previous/Next/Finish/Cancel and action buttons
    'enable flags string of 8 values:
    '1: Previous flag (Y/N/-), 2: Next flag (Y/N/-), 3: Finish flag (Y/N/-), 4: Cancel flag (Y/N/-)
    '5: Read Attributes flag (Y/N/-), 6: Write Attributes flag (Y/N/-), 7: Upload flag (Y/N/-), 8: Online Command flag (Y/N/-)
    'if '-' then no change made to the button
    Private Sub EnablePreviousNextFinishCancelButtons(enableFlags As String)
        'UDT 134959 - Ready/read/write attributes
        Dim strTemp As String
        ' Mid yields an empty string past the end of the text, so a short string such as "YN"
        ' changes only Previous and Next and leaves the other six buttons as they are.
        Dim ii As Integer
        'UDT 134959 - Ready/read/write attributes
        For ii = 1 To 8
            ' ToUpper makes "y" count as "Y", and Trim turns a space into an empty string, which
            ' means no change; any other character, such as "N" or "X", disables the button.
            strTemp = Mid(enableFlags, ii, 1).ToUpper.Trim()

            Select Case ii
                Case 1
                    'Previous button
                    If (strTemp.Length > 0) AndAlso
                            (strTemp <> "-") Then
                        ' Every case follows the same rule: "-" or empty leaves the button alone,
                        ' "Y" enables it, anything else disables it.
                        btnPrevious.Enabled = (strTemp = "Y")
                    End If
                Case 2
                    'Next button
                    If (strTemp.Length > 0) AndAlso
                            (strTemp <> "-") Then
                        btnNext.Enabled = (strTemp = "Y")
                    End If
                Case 3
                    'Finish (Download) button
                    If (strTemp.Length > 0) AndAlso
                            (strTemp <> "-") Then
                        BtnDownload.Enabled = (strTemp = "Y")
                    End If

                Case 4
                    'Cancel button
                    If (strTemp.Length > 0) AndAlso
                            (strTemp <> "-") Then
                        btnCancel.Enabled = (strTemp = "Y")
                    End If

                Case 5
                    'Read Attributes (Button)
                    If (strTemp.Length > 0) AndAlso
                            (strTemp <> "-") Then
                        btnReadAttribute.Enabled = (strTemp = "Y")
                    End If

                Case 6
                    'Write Attributes (Button)
                    If (strTemp.Length > 0) AndAlso
                            (strTemp <> "-") Then
                        btnWriteAttribute.Enabled = (strTemp = "Y")
                    End If
                    'UDT 137162 - Upload
                Case 7
                    'Upload
                    If (strTemp.Length > 0) AndAlso
                            (strTemp <> "-") Then
                        BtnUpload.Enabled = (strTemp = "Y")
                    End If

                Case 8
                    'Online Command (Button)
                    If (strTemp.Length > 0) AndAlso
                            (strTemp <> "-") Then
                        BtnOnlineCommand.Enabled = (strTemp = "Y")
                    End If
            End Select
        Next
    End Sub
#End Region


End Class
