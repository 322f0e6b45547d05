Imports System.ComponentModel
Imports System.Reflection

''' <summary>
''' The wizard's start and step engine: the form load, the step handling, the connection
''' start/stop and the handlers the designer names.
''' </summary>
Partial Public Class FrmMain

#Region "Init form"

    Private Sub FrmMain_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            _isInitComponents = True

            ' 1. Settings and the last window placement
            pInitSettings.Load()
            ' The saved placement is restored only when the last state was Normal and both saved
            ' sizes are above zero, so a zero width or height keeps the designer's start position.
            ' The window state is applied in every case, so a Maximized last state reopens
            ' maximized at the default bounds.
            If pInitSettings.Last_WindowState = FormWindowState.Normal AndAlso pInitSettings.Last_WindowWidth > 0 AndAlso pInitSettings.Last_WindowHeight > 0 Then
                Me.StartPosition = FormStartPosition.Manual
                Me.Location = New Point(pInitSettings.Last_WindowLocationX, pInitSettings.Last_WindowLocationY)
                Me.Size = New Size(pInitSettings.Last_WindowWidth, pInitSettings.Last_WindowHeight)
            End If
            Me.WindowState = pInitSettings.Last_WindowState

            ' 2. Reference data and the data access bridge
            LoadRefData()
            ' The configuration path is kept in p_ConfigurationFile before the bridge is set up
            ' with it, so other code reads the same path the bridge was started with.
            p_ConfigurationFile = CONFIGURATION_FILE
            InitializeBridge(p_ConfigurationFile)
            ' The multicast process: the logger factory its adapters are made with.
            InitMulticastProcess()
            ' The device packages the multicast plan reads (its CAFs and planner); switching the
            ' multicast download on asks for a restart.
            If pInitSettings.EnableMulticastDownload Then BgwLoadPackages.RunWorkerAsync()

            ' 3. Installed licences and the application licence
            p_InstalledLicense = SwMonetarization.GetLicenseDatatable()
            ' The same feature pair and status check are repeated in MnuHelpLicensing_Click. An
            ' invalid licence only sets the status text and shows a modeless notice owned by this
            ' form. Loading goes on, so the wizard still opens.
            Dim feature As KeyValuePair(Of String, String) = GetEvveDorFeatureInfo()
            Dim appLicense As SwMonetarization.LicenseStatus = SwMonetarization.GetLicenseStatus(feature.Key, feature.Value)
            If Not appLicense.IsValid Then
                pstrStatusLabel = "APLT is not licensed: " & appLicense.Message
                Dim frmNoLic As New FrmNoLicense With {.Message = appLicense.Message}
                frmNoLic.Show(Me)
            End If

            ' 4. The device list page, the host list editor and the thread helper
            MobjControllerList = New FrmDeviceList
            MobjControllerList.InitForm(tpgStep1)
            MobjControllerList.InitValue()
            FrmHostDefinition = New FrmHostDefinition
            MobjThreadUtils = New clsThreadUtils

            ' 5. Connection controls, from the saved settings
            ntabMain.HideTabButton = True
            ntabConnectionParams.HideTabButton = True
            LoadNetworkInterfaces()
            LoadHostCombo(cmbNxEPassthru_HostName, pRefData_DS.tHost)
            ' The saved host index is applied only when it is inside the combo that was just
            ' filled. For example, a saved index of 3 with two hosts leaves the combo with no
            ' selection.
            If pInitSettings.Last_NxEPassthruHostIndex >= 0 AndAlso pInitSettings.Last_NxEPassthruHostIndex < cmbNxEPassthru_HostName.Items.Count Then cmbNxEPassthru_HostName.SelectedIndex = pInitSettings.Last_NxEPassthruHostIndex
            txtNxEPassthru_UserName.Text = pInitSettings.Last_NxEPassthruUserName
            ' SetConnectionParameters stores the selected position, not the rate text, as
            ' p_BaudRate_Enum. This list order is therefore what ties a position to a rate:
            ' position 2 is "9600".
            cmbBluetooth_BaudRate.Items.AddRange(New Object() {"1200", "4800", "9600", "19200", "38400", "76800"})
            cmbBluetooth_BaudRate.SelectedIndex = INIT_BAUD_RATE_INDEX
            cmbBluetooth_COMPort.Text = p_COMPort.ToString
            txtZigBee_PANOffset.Text = INIT_PAN_OFFSET.ToString
            txtDirectEthernet_UDPPort.Text = pInitSettings.Last_DirectEthernetUDPPort.ToString
            Dim routerIP() As String = Split(pInitSettings.Last_BACnetRouterIP, ".")
            If routerIP.Length = 4 Then
                txtBACnetRouter_AddressByte1.Text = routerIP(0)
                txtBACnetRouter_AddressByte2.Text = routerIP(1)
                txtBACnetRouter_AddressByte3.Text = routerIP(2)
                txtBACnetRouter_AddressByte4.Text = routerIP(3)
            End If
            txtBACnetRouter_UDPPort.Text = pInitSettings.Last_BACnetRouterUDPPort.ToString
            txtBACnetRouter_NetworkNumber.Text = pInitSettings.Last_BACnetRouterNetNumber.ToString

            ' The saved integer is cast to the enum. DirectEthernet, and any value matching none
            ' of the four named cases, selects the Direct Ethernet button.
            Select Case CType(pInitSettings.Last_ComunicationMethod, EnuComunicationMethod)
                Case EnuComunicationMethod.NxEPassThru : rabNxEPassthru.Checked = True
                Case EnuComunicationMethod.Bluetooth : rabBluetooth.Checked = True
                Case EnuComunicationMethod.ZigBee : rabZigBee.Checked = True
                Case EnuComunicationMethod.BACnetRouter : rabBACnetRouter.Checked = True
                Case Else : rabDirectEthernet.Checked = True
            End Select
            ' Setting Checked on a button that is already checked raises no CheckedChanged event.
            ' The handler is therefore called directly, so the transfer-to-device mode is applied
            ' either way.
            RabMode_TransferToDevice.Checked = True
            RabMode_TransferToDevice_CheckedChanged(RabMode_TransferToDevice, EventArgs.Empty)
            ' The flag is cleared before SelectTab and the step-0 call, so those run with
            ' initialisation marked as finished.
            _isInitComponents = False
            SelectTab()

            ' 6. Step 0
            m_PreviousStep = 0
            m_CurrentStep = 0
            HandleStep(m_CurrentStep, m_PreviousStep)
            tmrShowReleaseHistory.Enabled = True

        Catch ex As Exception
            ' The flag is also cleared here, so a failure part way through loading does not leave
            ' the form marked as initialising.
            _isInitComponents = False
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' The user's RefData file is seeded from the shipped one the first time, then read.
    ''' </summary>
    Private Sub LoadRefData()
        Try
            ' Seeding happens only when the user file is missing and the shipped file exists. The
            ' directory is created first because File.Copy does not create folders. The ".cnv1"
            ' copy overwrites any file already at that path.
            If Not IO.File.Exists(pRefData_Filename) AndAlso IO.File.Exists(APP_REFDATA_FILE) Then
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(pRefData_Filename))
                IO.File.Copy(APP_REFDATA_FILE, pRefData_Filename)
                ' A file seeded from the shipped one is current: it needs no conversion.
                IO.File.Copy(APP_REFDATA_FILE, pRefData_Filename & ".cnv1", True)
            End If
            ' CheckRefDBConversion runs before ReadXml, so the data set reads the file as it
            ' stands after conversion. Clear comes first because ReadXml adds rows to the tables
            ' it already holds rather than replacing them.
            If IO.File.Exists(pRefData_Filename) Then
                CheckRefDBConversion()
                pRefData_DS.Clear()
                pRefData_DS.ReadXml(pRefData_Filename)
            End If
        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Both network interface combos list the IPv4 addresses of this computer, in the same order.
    ''' </summary>
    Private Sub LoadNetworkInterfaces()
        ' Only interfaces whose status is Up are read, and only their IPv4 (InterNetwork)
        ' addresses are kept. An interface with several IPv4 addresses adds each of them, in
        ' enumeration order.
        Dim addresses As New List(Of String)
        For Each nic As Net.NetworkInformation.NetworkInterface In Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
            If nic.OperationalStatus = Net.NetworkInformation.OperationalStatus.Up Then
                For Each addr As Net.NetworkInformation.UnicastIPAddressInformation In nic.GetIPProperties().UnicastAddresses
                    If addr.Address.AddressFamily = Net.Sockets.AddressFamily.InterNetwork Then addresses.Add(addr.Address.ToString)
                Next
            End If
        Next
        cmbDirectEthernet_NetworkInterface.Items.Clear()
        cmbBACnetRouter_NetworkInterface.Items.Clear()
        ' Both combos get the same addresses in the same order, so a position means the same
        ' address in either combo.
        For Each addr As String In addresses
            cmbDirectEthernet_NetworkInterface.Items.Add(addr)
            cmbBACnetRouter_NetworkInterface.Items.Add(addr)
        Next
        ' The saved IP is matched first. If it is not found, the saved index is used when it is
        ' below the count; otherwise -1 becomes 0 through Math.Max. Example: the IP is not found,
        ' the saved index is 1 and there are three addresses, giving position 1; a saved index of
        ' 5 gives 0. With no addresses, no selection is made.
        Dim index As Integer = addresses.IndexOf(pInitSettings.NetworkInterface_IP)
        If index < 0 AndAlso pInitSettings.Last_NetworkInterfaceIndex < addresses.Count Then index = pInitSettings.Last_NetworkInterfaceIndex
        If addresses.Count > 0 Then cmbDirectEthernet_NetworkInterface.SelectedIndex = Math.Max(index, 0)
    End Sub

    ''' <summary>
    ''' Copies the connection page into the saved settings (before they are written on close).
    ''' </summary>
    Private Sub GetInitComunicationSettings()
        Try
            With pInitSettings
                ' SelectedIndex is -1 when nothing is selected. The saved IP is overwritten only
                ' when an item is selected, so the last known address survives an empty combo.
                .Last_NetworkInterfaceIndex = cmbDirectEthernet_NetworkInterface.SelectedIndex
                If cmbDirectEthernet_NetworkInterface.SelectedItem IsNot Nothing Then .NetworkInterface_IP = cmbDirectEthernet_NetworkInterface.SelectedItem.ToString
                ' Each numeric box passes its current saved value as both extra GetInt arguments,
                ' so what GetInt returns for unusable text is the previous setting.
                .Last_DirectEthernetUDPPort = GetInt(txtDirectEthernet_UDPPort.Text, .Last_DirectEthernetUDPPort, .Last_DirectEthernetUDPPort)
                .Last_NxEPassthruHostIndex = cmbNxEPassthru_HostName.SelectedIndex
                .Last_NxEPassthruUserName = txtNxEPassthru_UserName.Text
                ' The router address is saved in the dotted form that FrmMain_Load splits back
                ' into the four byte boxes.
                .Last_BACnetRouterIP = GetBACnetRouterAddress()
                .Last_BACnetRouterUDPPort = GetInt(txtBACnetRouter_UDPPort.Text, .Last_BACnetRouterUDPPort, .Last_BACnetRouterUDPPort)
                .Last_BACnetRouterNetNumber = GetInt(txtBACnetRouter_NetworkNumber.Text, .Last_BACnetRouterNetNumber, .Last_BACnetRouterNetNumber)
            End With
        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    Private Function GetBACnetRouterAddress() As String
        ' The box texts are joined as typed, with a dot between each, giving the string that
        ' SetConnectionParameters sends as the router IP and that the settings save.
        Return txtBACnetRouter_AddressByte1.Text & "." & txtBACnetRouter_AddressByte2.Text & "." & txtBACnetRouter_AddressByte3.Text & "." & txtBACnetRouter_AddressByte4.Text
    End Function

    ''' <summary>
    ''' Copies the page of the chosen connection type into the connection variables the Start*
    ''' requests read.
    ''' </summary>
    Private Sub SetConnectionParameters()
        Dim nic As String = If(cmbDirectEthernet_NetworkInterface.SelectedItem Is Nothing, "0.0.0.0", cmbDirectEthernet_NetworkInterface.SelectedItem.ToString)
        Select Case p_ComunicationMethod
            ' Direct Ethernet uses the local interface address as both the interface and the
            ' target IP, with network number 0. 47808 is the standard BACnet/IP UDP port and is
            ' passed as both extra GetUSht arguments.
            Case EnuComunicationMethod.DirectEthernet
                p_ConnectionParam.InterfaceAddress = nic
                p_ConnectionParam.IPAddress = nic
                p_ConnectionParam.UDPPort = GetUSht(txtDirectEthernet_UDPPort.Text, 47808, 47808)
                p_ConnectionParam.NetworkNumber = 0
            ' The router case binds to the local interface but targets the address from the four
            ' router boxes, and reads its own UDP port and network number.
            Case EnuComunicationMethod.BACnetRouter
                p_ConnectionParam.InterfaceAddress = nic
                p_ConnectionParam.IPAddress = GetBACnetRouterAddress()
                p_ConnectionParam.UDPPort = GetUSht(txtBACnetRouter_UDPPort.Text, 47808, 47808)
                p_ConnectionParam.NetworkNumber = GetUSht(txtBACnetRouter_NetworkNumber.Text, 0, 0)
            ' For NxE passthru only the trunk number is copied, and only when the selected item is
            ' a ClsTrunkInfo. Otherwise p_TrunkNumber keeps its previous value. ZigBee has no
            ' case, so nothing is copied for it.
            Case EnuComunicationMethod.NxEPassThru
                Dim trunk As ClsTrunkInfo = TryCast(cmbNxEPassthru_Trunk.SelectedItem, ClsTrunkInfo)
                If trunk IsNot Nothing Then p_TrunkNumber = trunk.TrunkNumber
            Case EnuComunicationMethod.Bluetooth
                ' A COM port that cannot be read keeps the current p_COMPort. An unselected baud
                ' combo (-1) is clamped to position 0, the first rate in the list.
                p_COMPort = GetUSht(cmbBluetooth_COMPort.Text, p_COMPort, p_COMPort)
                p_BaudRate_Enum = CUShort(Math.Max(cmbBluetooth_BaudRate.SelectedIndex, 0))
        End Select
    End Sub

#End Region

#Region "Wizard steps"

    ''' <summary>
    ''' Step 0: tool mode and connection. Step 1: connected, device list and discovery. Step 2: the
    ''' selected devices are planned for the action. Step 3: the action runs (p_ToolActionType).
    ''' </summary>
    Private Sub HandleStep(ByVal currentStep As Integer, ByVal previousStep As Integer)
        ' Every caller first sets m_PreviousStep and m_CurrentStep and then passes them here; the
        ' previous step decides between connecting and returning in step 1, and disconnecting in
        ' step 0. The result icons are hidden on every step entry. The buttons get an eight-letter
        ' Y/N string, or the one the device list returns.
        Try
            If MobjControllerList IsNot Nothing Then MobjControllerList.CurrentStep = currentStep
            picResult.Visible = False
            picWarning.Visible = False

            Select Case currentStep
                Case 0
                    ' Returning to step 0 from any later step disconnects first. Load and a failed
                    ' connection both pass through this case, but only the failed connection has a
                    ' previous step above 0.
                    If previousStep > 0 Then StartDisconnect()
                    ntabMain.SelectedTab = tpgStep0
                    lblTitle.Text = "Connection"
                    p_ProcessStep = 0
                    EnableControl()
                    EnablePreviousNextFinishCancelButtons("NYNYNNNN")

                Case 1
                    ntabMain.SelectedTab = tpgStep1
                    ' Arriving from step 0 starts the connection. Parameters are copied from the
                    ' page, the bus is set up for its type and tool mode, and the list is reset.
                    ' Every button stays off while bgwConnection runs, and
                    ' StartConnectionCompleted decides the outcome. Arriving back from a later
                    ' step only clears the filter and lets the list set the buttons.
                    If previousStep = 0 Then
                        SetConnectionParameters()
                        InitByComunicationBusType(p_ComunicationBusType, p_ToolMode)
                        MobjControllerList.InitValue()
                        EnablePreviousNextFinishCancelButtons("NNNNNNNN")
                        p_ProcessStep = 1
                        pstrStatusLabel = "Connecting..."
                        ssStatusLabel.Text = pstrStatusLabel
                        tmrRefreshUI.Enabled = True
                        ShowWaitSignal(True)
                        StartBackgroundWorker(bgwConnection)
                    Else
                        MobjControllerList.SetBindingSourceFilter(String.Empty)
                        p_ProcessStep = 4
                        EnablePreviousNextFinishCancelButtons(MobjControllerList.EnableNextButton())
                    End If

                Case 2
                    ntabMain.SelectedTab = tpgStep1
                    ' Step 2 starts a fresh pass. The attempt counter is set to 1, recovery is
                    ' turned off, and every row's ProcessStatus is set to 0. AcceptChanges then
                    ' leaves no pending edits in the table.
                    p_DownloadAttempt = 1
                    p_RecoverProcess = False
                    For Each dr As Utils_DS.DeviceListRow In MobjControllerList.Utils_DS.DeviceList.Rows
                        dr.ProcessStatus = 0
                    Next
                    MobjControllerList.Utils_DS.DeviceList.AcceptChanges()
                    EnablePreviousNextFinishCancelButtons("NNNNNNNN")
                    pstrStatusLabel = "Reading controller(s) information..."
                    ssStatusLabel.Text = pstrStatusLabel
                    tmrRefreshUI.Enabled = True
                    ShowWaitSignal(True)
                    ' A multicast transfer to device first writes the instance numbers the user changed (FrmMain.MulticastHandlers.vb).
                    If pInitSettings.EnableMulticastDownload AndAlso p_ToolMode = EnuToolMode.TransferToDevice Then
                        ' In multicast mode p_DeviceList is a separate copy of schema and rows.
                        ' Later grid changes do not reach it until BgwRefreshGridAfterUpdate
                        ' merges it back after the instance-number update.
                        p_DeviceList = MobjControllerList.Utils_DS.DeviceList.Copy
                        ' A new plan: its planners are downloaded from the first (DownloadMultiDevices advances the index first).
                        p_PlannerList.Clear()
                        p_LoadPlannerIndex = -1
                        StartBackgroundWorker(BgwUpdateInstanceNumber)
                    Else
                        p_InstanceNumbersAndCafs.Clear()
                        PopulateDeviceGroup()
                        GetMultiControllersInfo_Groups()
                    End If

                Case 3
                    ' Only the fourth button letter is enabled while the action runs. The stop
                    ' flag is cleared and p_IsDownloading is set, which TmrKeepAwake reads. The
                    ' log is given the tool mode before InitLogFile.
                    ntabMain.SelectedTab = tpgStep1
                    EnablePreviousNextFinishCancelButtons("NNNYNNNN")
                    p_IsStopDownloading = False
                    p_IsDownloading = True
                    pobjDownloadLog.ToolMode = p_ToolMode
                    pobjDownloadLog.InitLogFile()
                    Select Case p_ToolActionType
                        Case EnuToolActionType.Download, EnuToolActionType.Upload
                            ' The status poll follows the transfers: once nothing runs, its tick ends the pass (retry or result)
                            ' on the rows of the list, as the poll pushes them.
                            If Not (pInitSettings.EnableMulticastDownload AndAlso p_ToolMode = EnuToolMode.TransferToDevice) Then p_DeviceList = MobjControllerList.Utils_DS.DeviceList
                            ' The transfer slots of the rows whose transfer type takes them (ClsDownload.StartDownLoad).
                            pobjDownload.InitDownload()
                            ' NeedRefresh is set and the poll timer started before the transfers
                            ' begin, so the first tick already refreshes status.
                            pobjCommandStatus.NeedRefresh = True
                            tmrRefreshDownloadStatus.Enabled = True
                            DownloadMultiDevices_Groups()
                        ' Attribute and online-command actions run their own per-device loops,
                        ' without the download poll or transfer slots.
                        Case EnuToolActionType.ReadAttribute, EnuToolActionType.WriteAttribute
                            ReadWriteAttrMultiDevices()
                        Case EnuToolActionType.OnlineCommand
                            ApplyCommandMultiDevices()
                    End Select
            End Select

        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the parameter page of the chosen connection type.
    ''' </summary>
    Private Sub SelectTab()
        Try
            ' Direct Ethernet is the page used when none of the other four buttons is checked.
            Dim page As TabPage = tpgDirectEthernet
            If rabNxEPassthru.Checked Then
                page = tpgNxEPassthru
            ElseIf rabBluetooth.Checked Then
                page = tpgBluetooth
            ElseIf rabBACnetRouter.Checked Then
                page = tpgBACnetRouter
            ElseIf rabZigBee.Checked Then
                page = tpgZigBee
            End If
            ntabConnectionParams.SelectedTab = page
            ' The Selected handler is called directly because assigning the page that is already
            ' selected raises no Selected event.
            NtabConnectionParams_Selected(ntabConnectionParams, New TabControlEventArgs(page, ntabConnectionParams.TabPages.IndexOf(page), TabControlAction.Selected))
            ' NxE passthru needs a login (supervisory device and trunk) before Next.
            btnNext.Enabled = Not rabNxEPassthru.Checked OrElse cmbNxEPassthru_Trunk.SelectedItem IsNot Nothing
        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' The connection page and the tool mode can be changed only at step 0; menus that change the
    ''' settings are closed while a process runs. After a process the wizard buttons follow the list.
    ''' </summary>
    Private Sub EnableControl()
        ' Step 0 enables the connection and settings controls, and every later step disables them.
        ' Discovery is allowed only at step 1. At step 0 the buttons are left to the caller,
        ' because the list is consulted only after step 0.
        Dim atStart As Boolean = (m_CurrentStep = 0)
        grbToolMode.Enabled = atStart
        grbLeftPanel.Enabled = atStart
        grbRightPanel.Enabled = atStart
        mnuFilePreference.Enabled = atStart
        mnuAdminViewDefinition.Enabled = atStart
        If MobjControllerList IsNot Nothing AndAlso m_CurrentStep > 0 Then
            MobjControllerList.btnDiscovery.Enabled = (m_CurrentStep = 1)
            EnablePreviousNextFinishCancelButtons(MobjControllerList.EnableNextButton())
        End If
    End Sub

#End Region

#Region "Connection"

    ''' <summary>
    ''' This runs after the connection worker. Success normally means p_ConnectionStatus is 1. For
    ''' multicast transfer-to-device it means a bus or a command engine adapter was created instead.
    ''' The status label shows the text the worker left.
    ''' </summary>
    Private Sub StartConnectionCompleted()
        Try
            tmrRefreshUI.Enabled = False
            ShowWaitSignal(False)
            Dim connected As Boolean = (p_ConnectionStatus = 1)
            If pInitSettings.EnableMulticastDownload AndAlso p_ToolMode = EnuToolMode.TransferToDevice Then
                connected = (p_Bus IsNot Nothing OrElse p_CommandEngineAdapter IsNot Nothing)
            End If
            ssStatusLabel.Text = pstrStatusLabel

            If connected Then
                Select Case p_ToolMode
                    Case EnuToolMode.TransferToDevice : lblTitle.Text = "Transfer to Device(s) - Connected"
                    Case EnuToolMode.TransferToComputer : lblTitle.Text = "Transfer to Computer - Connected"
                    Case EnuToolMode.ReadWriteAttribute : lblTitle.Text = "Read/write Attributes - Connected"
                    Case EnuToolMode.OnlineCommand : lblTitle.Text = "Online Commands - Connected"
                End Select
                ' The SA bus suffix is appended after the mode title, giving for example "Online
                ' Commands - Connected (via SA Bus)".
                If p_IsConnectedViaSABus Then lblTitle.Text &= " (via SA Bus)"
                EnablePreviousNextFinishCancelButtons(MobjControllerList.EnableNextButton())
                EnableControl()
                ' When the setting is on, discovery starts right after connecting, with the same
                ' guards as a manual start.
                If pInitSettings.DiscoverAfterConnected Then StartDeviceDiscovery()
            Else
                MsgBox("The connection could not be established." & vbCrLf & vbCrLf & pstrStatusLabel, MsgBoxStyle.Exclamation, "APLT - Connection")
                ' On failure the wizard goes back with previous step 1 and current step 0. Case 0
                ' then calls StartDisconnect to release whatever part of the connection was set
                ' up.
                m_PreviousStep = m_CurrentStep
                m_CurrentStep = 0
                HandleStep(m_CurrentStep, m_PreviousStep)
            End If
        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    Private Sub StartDisconnect()
        Try
            pstrStatusLabel = "Disconnecting..."
            ssStatusLabel.Text = pstrStatusLabel
            ' Wait blocks the UI thread until the reset on the thread pool has ended, so the
            ' multicast connection is reset before the disconnect worker starts.
            If pInitSettings.EnableMulticastDownload AndAlso p_ToolMode = EnuToolMode.TransferToDevice Then
                ' On the pool: its awaits must not come back to this (waiting) UI thread.
                Task.Run(Function() ResetConnection_Async()).Wait()
            End If
            ' The worker starts only when it is idle, so a disconnect asked for while one is
            ' running is dropped rather than queued.
            If Not bgwDisconnect.IsBusy Then bgwDisconnect.RunWorkerAsync()
        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    Private Sub StartDisconnectCompleted()
        ' The status and process step go back to 0, the values step 0 starts from, so a following
        ' connect begins fresh.
        p_ConnectionStatus = 0
        p_ProcessStep = 0
        pstrStatusLabel = "Disconnected"
        ssStatusLabel.Text = pstrStatusLabel
        lblTitle.Text = "Connection"
    End Sub

    Private Sub StartDeviceDiscovery()
        Try
            ' A second start is ignored while either discovery worker is still busy. Otherwise the
            ' list's controls are locked and only its stop button stays on, until the workers
            ' finish.
            If bgwStartDeviceDiscoveryRequest.IsBusy OrElse bgwGetDiscoveredDeviceList.IsBusy Then Exit Sub
            MobjControllerList.btnDiscovery.Enabled = False
            MobjControllerList.btnStop.Enabled = True
            EnablePreviousNextFinishCancelButtons("NNNNNNNN")
            pstrStatusLabel = "Discovery in progress"
            ssStatusLabel.Text = pstrStatusLabel
            tmrRefreshUI.Enabled = True
            ShowWaitSignal(True)
            ' Only the devices this discovery finds are listed (as after an update, FrmMain.9.vb).
            ClearDiscoveredDevicesList()
            StartBackgroundWorker(bgwStartDeviceDiscoveryRequest)
        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

#End Region

#Region "Handlers"

    Private Sub FrmMain_FormClosing_Handler(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' The designer handler only forwards to FrmMain_FormClosing with the same arguments, so
        ' closing logic such as saving the settings lives there.
        FrmMain_FormClosing(sender, e)
    End Sub

    Private Sub BtnOnlineCommand_Click(sender As Object, e As EventArgs) Handles BtnOnlineCommand.Click
        Try
            ' The online command jumps straight to step 3 from whatever step is current. Case 3
            ' then calls ApplyCommandMultiDevices because of the action type set here.
            p_ToolActionType = EnuToolActionType.OnlineCommand
            m_PreviousStep = m_CurrentStep
            m_CurrentStep = 3
            HandleStep(m_CurrentStep, m_PreviousStep)
        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    Private Sub BgwRefreshGridAfterUpdate_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles BgwRefreshGridAfterUpdate.RunWorkerCompleted
        Try
            ' The rediscovered devices are loaded first, with a second argument of 0. The copy
            ' into p_UpdatedRows then happens while the grid still holds the values the
            ' controllers now answer. After that Merge lays the user's rows over them.
            GetDiscoveredDeviceListCompleted(pallDiscoveredDevices, 0)
            ' The user's rows (selection, files, settings) go back over the rediscovered ones; a written row
            ' (p_UpdatedRows, by controller number) takes what its controller now answers as its original.
            For Each dr As Utils_DS.DeviceListRow In MobjControllerList.Utils_DS.DeviceList.Rows
                If p_UpdatedRows.ContainsKey(dr.ControllerNumber) Then
                    p_UpdatedRows(dr.ControllerNumber).Orig_InstNumber = dr.Orig_InstNumber
                    p_UpdatedRows(dr.ControllerNumber).DeviceObject = dr.DeviceObject
                End If
            Next
            MobjControllerList.Utils_DS.DeviceList.Merge(p_DeviceList)
            MobjControllerList.Utils_DS.DeviceList.AcceptChanges()
            ' The same planning as the non-multicast path of step 2 follows: the instance number
            ' and CAF map is cleared, the groups are rebuilt and the controllers are read again.
            p_InstanceNumbersAndCafs.Clear()
            PopulateDeviceGroup()
            GetMultiControllersInfo_Groups()
        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the result icon once a process has ended: the warning when a selected row did not
    ''' finish (ProcessStatus below 5, -99 included).
    ''' </summary>
    Private Sub TmrCheckResult_Tick(sender As Object, e As EventArgs) Handles TmrCheckResult.Tick
        Try
            ' The timer is turned off first, so the result is shown once per enabling. A
            ' ProcessStatus of 5 marks a finished row, as BgwApplyCommand_RunWorkerCompleted sets
            ' it. Example: three selected rows with statuses 5, 5 and -99 give failed = 1, which
            ' shows the warning. With no selected rows failed is 0, so the result icon shows.
            TmrCheckResult.Enabled = False
            Dim failed As Integer = MobjControllerList.Utils_DS.DeviceList.Select("Selected = True AND ProcessStatus < 5").Length
            picWarning.Visible = (failed > 0)
            picResult.Visible = (failed = 0)
            ' The log button is shown only for the two transfer modes, the ones step 3 prepares a
            ' log for.
            btnShowLog.Visible = (p_ToolMode = EnuToolMode.TransferToDevice Or p_ToolMode = EnuToolMode.TransferToComputer)
            EnablePreviousNextFinishCancelButtons("YNNYNNNN")
            ShowWaitSignal(False)
        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    Private Sub TmrKeepAwake_Tick(sender As Object, e As EventArgs) Handles TmrKeepAwake.Tick
        Try
            ' kernel32 exists only on Windows.
            If p_IsDownloading AndAlso Environment.OSVersion.Platform = PlatformID.Win32NT Then
                ' ES_CONTINUOUS with ES_SYSTEM_REQUIRED asks Windows to keep the system from
                ' sleeping. The call is made on each tick only while p_IsDownloading is set.
                SetThreadExecutionState(EXECUTION_STATE.ES_CONTINUOUS Or EXECUTION_STATE.ES_SYSTEM_REQUIRED)
            End If
        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Another attempt for the failed rows: they are planned again (the groups are rebuilt already).
    ''' </summary>
    Private Sub TmrRecoverProcess_Tick(sender As Object, e As EventArgs) Handles TmrRecoverProcess.Tick
        Try
            ' The timer is turned off at once, so each enabling gives one attempt.
            TmrRecoverProcess.Enabled = False
            ' A stop asked for during the failed pass ends the process as cancelled, not with another attempt.
            If p_IsStopDownloading Then
                DownloadMultiDevices(p_CurrentDeviceModelName)
                Exit Sub
            End If
            ' p_RecoverProcess marks the coming controller read as a retry, and the wait signal
            ' and UI refresh run as in a normal step 2.
            p_RecoverProcess = True
            tmrRefreshUI.Enabled = True
            ShowWaitSignal(True)
            GetMultiControllersInfo_Groups()
        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' The recovery planning has ended: the download starts again, as the Download button does.
    ''' </summary>
    Private Sub TmrRecoverProcess2_Tick(sender As Object, e As EventArgs) Handles TmrRecoverProcess2.Tick
        Try
            TmrRecoverProcess2.Enabled = False
            ' The action follows the tool mode: Transfer to Computer restarts as Upload and every
            ' other mode as Download. Step 3 is then entered from the current step.
            p_ToolActionType = If(p_ToolMode = EnuToolMode.TransferToComputer, EnuToolActionType.Upload, EnuToolActionType.Download)
            m_PreviousStep = m_CurrentStep
            m_CurrentStep = 3
            HandleStep(m_CurrentStep, m_PreviousStep)
        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    Private Sub BgwApplyCommand_DoWork(sender As Object, e As DoWorkEventArgs) Handles bgwApplyCommand.DoWork
        ' This runs on a worker thread and reads p_ObjectInfo and pobjControllerInfo, which are
        ' prepared before the worker starts. BACnet/IP addresses the device by its original
        ' instance number and MS/TP by its MAC address. Any other bus type leaves the reference
        ' empty.
        Try
            Dim deviceReference As String = ""
            Dim request As String = ""
            Select Case p_ComunicationBusType
                Case EnuComunicationBusType.BACnet_IP
                    deviceReference = "/$MSTP:0:i." & pobjControllerInfo.Orig_InstNumber.ToString & p_ObjectInfo.Reference
                Case EnuComunicationBusType.BACnet_MSTP
                    deviceReference = "/$MSTP:1:" & pobjControllerInfo.MacAddress.ToString & p_ObjectInfo.Reference
            End Select
            ' Command 0 (reset user password) writes no attribute: it has no value.
            If p_ObjectInfo.PropertyValue.Length > 0 AndAlso p_ObjectInfo.PropertyDataType.Length > 0 Then request = BuildWriteAttrRequest(deviceReference, p_ObjectInfo)
            ' With no request built, the bridge is not called and the response is empty.
            p_ObjectInfo.Write_Response = If(String.IsNullOrEmpty(request), String.Empty, mobjBridge.Request(request))
        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    Private Sub BgwApplyCommand_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles bgwApplyCommand.RunWorkerCompleted
        Try
            ' The end time is stamped for every device. "OK" gives Done with status 5, and
            ' anything else gives "Failed " plus the result with -99. These are the values
            ' TmrCheckResult_Tick counts.
            p_drDeviceList.DownloadEndTime = Date.Now
            If p_ObjectInfo.Write_StatusResult = "OK" Then
                p_drDeviceList.Status = "Done"
                p_drDeviceList.ProcessStatus = 5
            Else
                p_drDeviceList.Status = "Failed " & p_ObjectInfo.Write_StatusResult
                p_drDeviceList.ProcessStatus = -99
            End If
            MobjControllerList.Utils_DS.DeviceList.AcceptChanges()
        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message, False)
        Finally
            ' ApplyCommandMultiDevices is called from Finally, so the next call happens even when
            ' updating this row throws.
            ApplyCommandMultiDevices()
        End Try
    End Sub

    Private Sub MnuHelpLicensing_Click(sender As Object, e As EventArgs) Handles mnuHelpLicensing.Click
        Try
            ' The licence table is read again, so licences installed since startup are seen.
            ' ShowDialog does not dispose the form when it closes, so it is disposed here after
            ' the modal notice.
            p_InstalledLicense = SwMonetarization.GetLicenseDatatable()
            Dim feature As KeyValuePair(Of String, String) = GetEvveDorFeatureInfo()
            Dim appLicense As SwMonetarization.LicenseStatus = SwMonetarization.GetLicenseStatus(feature.Key, feature.Value)
            If appLicense.IsValid Then
                MsgBox(feature.Key & " " & feature.Value & " is licensed until " & appLicense.ExpireDate.ToString, MsgBoxStyle.Information, "APLT - Activation")
            Else
                Dim frmNoLic As New FrmNoLicense With {.Message = appLicense.Message}
                frmNoLic.ShowDialog(Me)
                frmNoLic.Dispose()
            End If
        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    Private Sub BgwCancelDownload_DoWork(sender As Object, e As DoWorkEventArgs) Handles BgwCancelDownload.DoWork
        ' The worker only raises the flag. TmrRecoverProcess_Tick and the transfer code read
        ' p_IsStopDownloading and end the process.
        p_IsStopDownloading = True
    End Sub

#End Region

End Class
