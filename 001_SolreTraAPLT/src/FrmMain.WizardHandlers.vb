' Drives the device wizard of the main form: step navigation, connection, discovery, controller
' info, download and attribute read/write. UI handlers copy input into shared p_ and m_ fields,
' then start BackgroundWorkers whose DoWork reads those fields off the UI thread. Each
' RunWorkerCompleted handler, back on the UI thread, takes the result and often starts the next
' worker, so discovery, device list and device info run as a chain. When multicast download is
' enabled for TransferToDevice, each worker blocks on an async variant instead of the older
' synchronous call. Workers report progress through pstrStatusLabel, and tmrRefreshUI copies it to
' the status bar.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Threading
Imports SolreTra.Garvevex.BasicServices
Imports Newtonsoft.Json
Imports SolreTra.Garvevex.DataAccess.Synchronization.Common

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

#Region "Private Methods"


#Region "Read/Write Datarow Column"
    ''' <summary>
    ''' Read/Write Datarow Column
    ''' </summary>
    Private Sub ReadWriteDatarowColumn()
        ' Handles at most one view column per call. The loop exits as soon as a read or write
        ' worker starts, and pblnOperationSequenceInProgress records this so the later stages are
        ' skipped.
        Try
            Dim pblnOperationSequenceInProgress As Boolean = False

            ' A zero or negative view type skips all per-column work and goes straight to the
            ' instance number check below.
            If p_DeviceViewType > 0 Then
                If p_dtViewColumn IsNot Nothing Then
                    Dim pstrValue As String = String.Empty
                    For Each prow As RefData_DS.tViewColumnRow In p_dtViewColumn.Rows
                        ' Status_ID 0 marks a column not yet handled. It is set to 1 before any
                        ' test, so a later call skips it, even when the column is missing from the
                        ' device row or the action type is neither read nor write.
                        If prow.Status_ID = 0 Then
                            prow.Status_ID = 1
                            p_DeviceListColumnName = GetDTViewColumnName(prow)
                            If Not String.IsNullOrEmpty(p_DeviceListColumnName) Then
                                ' View columns with no matching column in the device list row are
                                ' passed over without starting a worker.
                                If p_drDeviceList.Table.Columns.Contains(p_DeviceListColumnName) Then
                                    p_DeviceListItem = p_drDeviceList(p_DeviceListColumnName)

                                    ' Copies the column's object and property description into the
                                    ' shared p_ObjectInfo, which the read and write workers take
                                    ' as their request.
                                    With prow
                                        p_ObjectInfo.AttributeName = .AttributeName
                                        p_ObjectInfo.ObjectReference = .ObjectReference
                                        p_ObjectInfo.PropertyID = .PropertyID
                                        p_ObjectInfo.PropertyDataType = .DataType
                                        p_ObjectInfo.ObjectType_ID = .ObjectType_ID
                                        p_ObjectInfo.ObjectInstance = .ObjectInstance
                                        p_ObjectInfo.PropertyEnumSet_ID = .PropertyEnumSet_ID
                                    End With

                                    ' IsReady is cleared before the worker starts, so the object
                                    ' is marked not ready until the operation sets it again.
                                    p_ObjectInfo.IsReady = False


                                    Select Case p_ToolActionType
                                        Case EnuToolActionType.ReadAttribute
                                            Call StartBackgroundWorker(bgwReadAttribute)
                                            pblnOperationSequenceInProgress = True
                                            Exit For

                                        Case EnuToolActionType.WriteAttribute
                                            ' Formats the grid cell's text for the property's data
                                            ' type before writing. For example, an ENUM cell that
                                            ' yields "-1" is sent as an empty string by the next
                                            ' check.
                                            pstrValue = GetFormattedTextValue(p_ObjectInfo.PropertyDataType, GetStr(p_drDeviceList(p_DeviceListColumnName), "", ""))
                                            If p_ObjectInfo.PropertyDataType = "ENUM" And pstrValue = "-1" Then
                                                pstrValue = String.Empty
                                            End If

                                            p_ObjectInfo.PropertyValue = pstrValue
                                            Call StartBackgroundWorker(bgwWriteAttribute)
                                            pblnOperationSequenceInProgress = True
                                            Exit For
                                    End Select
                                End If
                            End If
                        End If
                    Next

                End If
            End If

            ' Runs only when every view column has been handled. It writes the row's instance
            ' number once, and only if it differs from the original value.
            If Not pblnOperationSequenceInProgress Then
                ' InstanceNumberUpdated is set to True once the write starts, so a later call does
                ' not send the same instance number again.
                If p_drDeviceList.InstanceNumber <> p_drDeviceList.Orig_InstNumber And p_drDeviceList.InstanceNumberUpdated = False Then
                    p_DeviceListColumnName = MobjControllerList.dgvMain_InstanceNumber.Name
                    p_ObjectInfo.AttributeName = "InstanceNumber"
                    p_ObjectInfo.ObjectReference = "8:7000"
                    p_ObjectInfo.PropertyID = 65530
                    p_ObjectInfo.PropertyDataType = "unsignedLong" 'We need to use this data type because it synchronizes the service with the value of dgvMain_Instance column so that we create a correct object
                    p_ObjectInfo.PropertyValue = p_drDeviceList.InstanceNumber.ToString()
                    p_ObjectInfo.ObjectType_ID = 0
                    p_ObjectInfo.ObjectInstance = 0
                    p_ObjectInfo.PropertyEnumSet_ID = 0
                    p_ObjectInfo.ClassId = 0
                    p_ObjectInfo.IsReady = False


                    ' In ReadAttribute mode an edited instance number is not written, and
                    ' pblnOperationSequenceInProgress stays False, so control moves on to
                    ' ReadWriteAttrMultiDevices.
                    Select Case p_ToolActionType
                        Case EnuToolActionType.ReadAttribute
                        Case EnuToolActionType.WriteAttribute
                            Call StartBackgroundWorker(bgwWriteAttribute)
                            p_drDeviceList.InstanceNumberUpdated = True
                            pblnOperationSequenceInProgress = True
                    End Select

                End If
            End If

            ' Reached when no column or instance number write was started. The sequence then moves
            ' on to the multi-device step.
            If Not pblnOperationSequenceInProgress Then
                Call ReadWriteAttrMultiDevices()
            End If

        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub
#End Region 'Read/Write Datarow Column

    ''' <summary>
    ''' Get Controller Info Completed
    ''' </summary>
    Private Sub GetControllerInfoCompleted()
        ' Runs on the UI thread after the controller info worker finishes. It copies the fetched
        ' info into the current device list row, sets its status, and then moves on to the next
        ' controller.
        Try
            If pobjControllerInfo IsNot Nothing Then
                With pobjControllerInfo

                    p_ACSversion = .ASCversion
                    p_DMCSversion = .DMCSversion
                    p_ComputerName = .ComputerName

                    p_drDeviceList.ACSVersion = .ASCversion
                    p_drDeviceList.DMCSVersion = .DMCSversion

                    p_drDeviceList.MainCodeVersion = .FirmwareVersion


                    p_drDeviceList.BootCodeVersion = .BootCodeVersion


                    ' The IP address is taken from the device only while the row still holds its
                    ' original value. A user's edit, where IPAddress differs from Orig_IPAddress,
                    ' is kept. Mask and router are always overwritten.
                    If p_drDeviceList.IPAddress = p_drDeviceList.Orig_IPAddress Then
                        p_drDeviceList.IPAddress = .IPAddress
                        p_drDeviceList.Orig_IPAddress = .IPAddress
                    End If
                    p_drDeviceList.IPMask = .IPMask
                    p_drDeviceList.Orig_IPMask = .IPMask

                    p_drDeviceList.IPRouter = .IPRouter
                    p_drDeviceList.Orig_IPRouter = .IPRouter

                    ' ProcessStatus 2 is written for every device whose info came back, whether or
                    ' not it was reachable.
                    p_drDeviceList.ProcessStatus = 2

                    ' A device counts as discovered only when the data is valid and ErrorCode is
                    ' 0. Anything else is marked NOT REACHABLE and NOT VALIDATED.
                    If .IsValidData And .ErrorCode = 0 Then

                        p_drDeviceList.Discovered = True
                        p_drDeviceList.Status = .JALBERIOSystemStatusDescription
                        p_drDeviceList.StatusCode = .JALBERIOSystemStatus

                    Else
                        p_drDeviceList.Discovered = False
                        p_drDeviceList.Status = "NOT REACHABLE"
                        p_drDeviceList.LoadActionDisplay = "NOT VALIDATED"
                        ' Refines NOT REACHABLE to OFFLINE when the error names one of the two
                        ' listed cases or contains OFFLINE in any case. For example, an ErrorName
                        ' of "device_offline" matches the InStr test.
                        Select Case .ErrorName
                            Case "PASSTHRU_SUPER_OFFLINE", "OBJECT_NOT_BOUND"
                                p_drDeviceList.Status = "OFFLINE"
                            Case Else
                                If InStr(.ErrorName.ToUpper, "OFFLINE", CompareMethod.Text) > 0 Then
                                    p_drDeviceList.Status = "OFFLINE"
                                End If
                        End Select


                    End If

                    ' Writes the updated row values back into the info object before the next
                    ' controller is requested.
                    pobjControllerInfo.UpdateFromDatarow(p_drDeviceList)

                    Call GetMultiControllersInfo(p_CurrentDeviceModelName)

                End With
            Else
                ' A missing info object is only logged. GetMultiControllersInfo is not called, so
                ' the sequence does not continue from here.
                Call ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, "Error: the object containing the Controller Info is 'empty'!", False)
            End If
        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Get Supervisory List
    ''' </summary>
    Private Sub GetSupervisoryList()
        ' Reads the login inputs into shared fields, then starts bgwGetSupervisoryList, which uses
        ' those fields. The fields must be set before RunWorkerAsync.
        Try
            Call cmbNxEPassthru_SupervDevice.Items.Clear()
            Call cmbNxEPassthru_Trunk.Items.Clear()


            ssStatusLabel.Text = ""
            panLeftPanel.Enabled = False
            btnNext.Enabled = False 'We don't want to handle the Next Step manually, is it is handled automatically as part of the normal processing of this step

            ' If no host is selected, SelectedItem is Nothing and reading Row throws. The Catch
            ' then restores the cursor.
            Dim rView As DataRowView = cmbNxEPassthru_HostName.SelectedItem
            Dim dr As RefData_DS.tHostRow = rView.Row

            ' With no host row the defaults are an empty host, port 443 and HTTPS rather than
            ' HTTP.
            p_Host = If(dr Is Nothing, String.Empty, dr.Name_IPAddress)
            p_Port = If(dr Is Nothing, UShort.Parse("443"), UShort.Parse(dr.Port.ToString()))
            p_IsHTTP = If(dr Is Nothing, False, dr.IsHTTP)
            p_UserName = txtNxEPassthru_UserName.Text
            ' Keeps the password as a SecureString for the worker, not as plain text.
            p_Password = GetSecureString(txtNxEPassthru_Password.Text)

            ' RunWorkerAsync throws InvalidOperationException if the worker is still busy. In that
            ' case the timer, cursor and login lock below are not applied.
            Call bgwGetSupervisoryList.RunWorkerAsync()

            tmrRefreshUI.Enabled = True
            Cursor = Cursors.WaitCursor

            Call EnableNxEPassThruLoginControls(False)
        Catch ex As Exception
            Cursor = Cursors.Default
            Call ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Get Trunk List
    ''' </summary>
    Private Sub GetTrunkList()
        Try
            ' Skipped while m_IsLoading_SupervisoryDevice is set, so selection changes made while
            ' that flag is set do not start trunk requests.
            If m_IsLoading_SupervisoryDevice = False Then
                cmbNxEPassthru_Trunk.Enabled = False

                ' With no selected device, p_SupervDeviceReference keeps its previous value, and
                ' that value is used for the request.
                If (cmbNxEPassthru_SupervDevice.SelectedItem IsNot Nothing) Then
                    Dim objSupervDeviceInfo As SupervisoryDeviceInfo
                    objSupervDeviceInfo = cmbNxEPassthru_SupervDevice.SelectedItem
                    If objSupervDeviceInfo IsNot Nothing Then
                        p_SupervDeviceReference = objSupervDeviceInfo.DeviceName
                    End If
                End If

                ' An empty reference means no trunk request is made. The trunk combo then stays
                ' disabled.
                If p_SupervDeviceReference.Length > 0 Then
                    Call bgwGetTrunkList.RunWorkerAsync()
                End If
            End If
        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Initialize By Comunication BusType
    ''' </summary>
    ''' <param name="comunicationBusType"></param>
    ''' <param name="toolMode"></param>
    Private Sub InitByComunicationBusType(ByVal comunicationBusType As EnuComunicationBusType, ByVal toolMode As EnuToolMode)
        ' Sets which grid columns and toolbar items show for the bus type and tool mode, and sets
        ' the device tables' primary key for that bus. For example, TransferToDevice over
        ' BACnet_IP shows DHCP, IP router and IP mask, and hides MACAddress.
        Try
            Dim blnIsBACnetIP As Boolean = comunicationBusType = EnuComunicationBusType.BACnet_IP
            Dim blnToolModeIsTransferToDevice As Boolean = toolMode = EnuToolMode.TransferToDevice
            Dim blnToolModeIsTransferToComputer As Boolean = toolMode = EnuToolMode.TransferToComputer
            Dim blnToolModeIsReadWriteAttribute As Boolean = toolMode = EnuToolMode.ReadWriteAttribute
            Dim blnToolModeIsOnlineCommand As Boolean = toolMode = EnuToolMode.OnlineCommand

            With Me.MobjControllerList
                .dgvMain_ComputerName.Visible = blnIsBACnetIP
                .dgvMain_SystemName.Visible = True
                .dgvMain_DeviceName.ReadOnly = True
                .dgvMain_ControllerNumber.Visible = blnIsBACnetIP
                ' The instance number is editable only in TransferToDevice and ReadWriteAttribute
                ' modes.
                .dgvMain_InstanceNumber.ReadOnly = blnToolModeIsTransferToComputer Or blnToolModeIsOnlineCommand
                .dgvMain_MACAddress.Visible = Not blnIsBACnetIP
                .dgvMain_CAFfilename.Visible = blnToolModeIsTransferToDevice Or blnToolModeIsTransferToComputer
                .dgvMain_BrowseCAFFilename.Visible = blnToolModeIsTransferToDevice Or blnToolModeIsTransferToComputer
                .dgvMain_DHCPEnabled.Visible = blnToolModeIsTransferToDevice And blnIsBACnetIP
                .dgvMain_IPAddress.Visible = blnIsBACnetIP
                .dgvMain_IPRouter.Visible = blnToolModeIsTransferToDevice And blnIsBACnetIP
                .dgvMain_IPMask.Visible = blnToolModeIsTransferToDevice And blnIsBACnetIP
                .dgvMain_ActivateAfterTransfer.Visible = (blnToolModeIsTransferToDevice And pInitSettings.ActivateAfterTransferColumnShow)
                .dgvMain_EnableLogicWhenActivated.Visible = (blnToolModeIsTransferToDevice And pInitSettings.EnableLogicWhenActivatedColumnShow)

                'Update FW Version and Boot Code Version for JC Protocol-2537
                .dgvMain_MainCodeVersion.Visible = blnToolModeIsTransferToDevice
                .dgvMain_BootCodeVersion.Visible = blnToolModeIsTransferToDevice
                .dgvMain_ForceBootDownload.Visible = blnToolModeIsTransferToDevice And Not pInitSettings.EnableMulticastDownload
                .dgvMain_ForceMainDownload.Visible = blnToolModeIsTransferToDevice And Not pInitSettings.EnableMulticastDownload

                .dgvMain_CmdAction.Visible = blnToolModeIsOnlineCommand 'New for Reset User Password, JC Protocol-2549
                .TssSep3.Visible = blnToolModeIsTransferToDevice
                .TsbShowLog.Visible = blnToolModeIsTransferToDevice Or blnToolModeIsTransferToComputer
                .btnValidate.Visible = blnToolModeIsTransferToDevice
                .btnGetDeviceInfo.Visible = blnToolModeIsTransferToDevice
                .TslIncludeFirmware.Visible = blnToolModeIsTransferToDevice And pInitSettings.EnableMulticastDownload
                .TscIncludeFirmware.Visible = blnToolModeIsTransferToDevice And pInitSettings.EnableMulticastDownload
                .TslTransferPreference.Visible = blnToolModeIsTransferToDevice And pInitSettings.EnableMulticastDownload
                .tsbNeverMulticast.Visible = blnToolModeIsTransferToDevice And pInitSettings.EnableMulticastDownload

                ' BACnet_IP rows are keyed by ControllerNumber plus InstanceNumber, and all other
                ' buses by MACAddress. Setting a key throws if existing rows break its uniqueness.
                ' AcceptChanges then commits pending row changes in each table.
                Select Case comunicationBusType
                    Case EnuComunicationBusType.BACnet_IP
                        .Utils_DS.DeviceList.PrimaryKey = New DataColumn() {Me.MobjControllerList.Utils_DS.DeviceList.Columns.Item("ControllerNumber"), Me.MobjControllerList.Utils_DS.DeviceList.Columns.Item("InstanceNumber")}
                        .Utils_DS.DeviceList.AcceptChanges()
                        p_DeviceList.PrimaryKey = New DataColumn() {p_DeviceList.Columns.Item("ControllerNumber"), p_DeviceList.Columns.Item("InstanceNumber")}
                        p_DeviceList.AcceptChanges()

                    Case Else
                        .Utils_DS.DeviceList.PrimaryKey = New DataColumn() {Me.MobjControllerList.Utils_DS.DeviceList.Columns.Item("MACAddress")}
                        .Utils_DS.DeviceList.AcceptChanges()
                        p_DeviceList.PrimaryKey = New DataColumn() {p_DeviceList.Columns.Item("MACAddress")}
                        p_DeviceList.AcceptChanges()
                End Select
            End With
        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Gets the translation from the Current Dictionary.
    ''' </summary>
    ''' <param name="category">The category of the String in the Dictionary.</param>
    ''' <param name="native">The Native String.</param>
    ''' <returns>If found, the translated String. Otherwise the Native String in the Current Culture.</returns>
    Private Function Transl4Displ(ByVal category As String, ByVal native As String) As String
        ' Starts from the native string, so if the dictionary lookup throws, the untranslated text
        ' is returned.
        Dim translation As String = native
        Try
            translation = ModL10n.Translate4Display(DICT_Context, category, native)
        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
        Return translation
    End Function

    ''' <summary>
    ''' Set MAP Default
    ''' </summary>
    Private Sub SetMAPDefault()
        ' Fills the BACnet router fields with fixed defaults. GetByteFromIP with indexes 0 to 3
        ' splits one dotted address into the four byte boxes.
        Try
            Me.txtBACnetRouter_AddressByte1.Text = GetByteFromIP("192.168.142.1", 0).ToString
            Me.txtBACnetRouter_AddressByte2.Text = GetByteFromIP("192.168.142.1", 1).ToString
            Me.txtBACnetRouter_AddressByte3.Text = GetByteFromIP("192.168.142.1", 2).ToString
            Me.txtBACnetRouter_AddressByte4.Text = GetByteFromIP("192.168.142.1", 3).ToString
            ' 47808 is the standard BACnet/IP UDP port.
            Me.txtBACnetRouter_UDPPort.Text = 47808.ToString
            Me.txtBACnetRouter_NetworkNumber.Text = 65001.ToString


        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Button Next Enabled
    ''' </summary>
    ''' <param name="value"></param>
    Private Sub ButtonNextEnabled(ByVal value As String) Handles MobjControllerList.Button_Next_Enabled
        ' Forwards the controller list's request to set the wizard buttons. The value string is
        ' passed through unchanged.
        Try
            Call EnablePreviousNextFinishCancelButtons(value)
        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub

    Private Sub Discovery_Requested() Handles MobjControllerList.Discovery_Requested
        Call StartDeviceDiscovery()
    End Sub


#End Region


#Region "Event Handlers"

    Private Sub RabConnMode_CheckedChanged(sender As Object, e As EventArgs) Handles rabBACnetRouter.CheckedChanged, rabBluetooth.CheckedChanged, rabDirectEthernet.CheckedChanged, rabZigBee.CheckedChanged, rabNxEPassthru.CheckedChanged
        ' _isInitComponents suppresses tab switching while the radio buttons are set during form
        ' initialization.
        If Not _isInitComponents Then
            Call SelectTab()
        End If
    End Sub

    Private Sub BtnPrevious_Click(sender As Object, e As EventArgs) Handles btnPrevious.Click
        Try
            ' Steps range from 0 to 4. Previous stops at 0, and HandleStep receives both the new
            ' step and the one being left.
            If m_CurrentStep > 0 Then
                m_PreviousStep = m_CurrentStep
                m_CurrentStep -= 1
                Call HandleStep(m_CurrentStep, m_PreviousStep)
            End If
        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub

    Private Sub BtnNext_Click(sender As Object, e As EventArgs) Handles btnNext.Click
        Try
            ' Next stops at step 4. Going from step 3, HandleStep(4, 3) is called.
            If m_CurrentStep < 4 Then
                m_PreviousStep = m_CurrentStep
                m_CurrentStep += 1
                Call HandleStep(m_CurrentStep, m_PreviousStep)
            End If
        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub


    ''' <summary>
    ''' Runs on the worker thread. Each multicast path blocks on its async method with
    ''' GetAwaiter().GetResult(), so the worker stays busy until the connection attempt ends, and
    ''' any exception reaches the Catch unwrapped.
    ''' </summary>
    Private Sub BgwConnection_DoWork(sender As Object, e As DoWorkEventArgs) Handles bgwConnection.DoWork
        Try
            Select Case p_ComunicationMethod
                Case EnuComunicationMethod.Bluetooth
                    ' In multicast TransferToDevice mode, Bluetooth has no connection step. ZigBee
                    ' does nothing in either mode.
                    If pInitSettings.EnableMulticastDownload AndAlso p_ToolMode = EnuToolMode.TransferToDevice Then

                    Else
                        Call StartBluetoothConnection()
                    End If
                Case EnuComunicationMethod.NxEPassThru
                    If pInitSettings.EnableMulticastDownload AndAlso p_ToolMode = EnuToolMode.TransferToDevice Then
                        ConnectViaPassthru_Async().GetAwaiter().GetResult()
                    Else
                        Call StartNxEPassthruConnection()
                    End If

                Case EnuComunicationMethod.ZigBee
                Case EnuComunicationMethod.BACnetRouter
                    If pInitSettings.EnableMulticastDownload AndAlso p_ToolMode = EnuToolMode.TransferToDevice Then
                        ConnectViaBACnetRouter_Async().GetAwaiter().GetResult()
                    Else
                        Call StartBACnetRouterConnection()
                    End If

                    ' The timer is a UI component, so it is enabled through Invoke on the form's
                    ' thread rather than from the worker thread.
                    Me.Invoke(New System.Windows.Forms.MethodInvoker(Sub() tmrRefreshUI.Enabled = True))

                Case EnuComunicationMethod.DirectEthernet
                    If pInitSettings.EnableMulticastDownload AndAlso p_ToolMode = EnuToolMode.TransferToDevice Then
                        ConnectViaDirectBACnetIP_Async().GetAwaiter().GetResult()
                    Else
                        Call StartDirectEthernetConnection()
                    End If

                    Me.Invoke(New System.Windows.Forms.MethodInvoker(Sub() tmrRefreshUI.Enabled = True))
            End Select

        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub

    Private Sub BgwConnection_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles bgwConnection.RunWorkerCompleted
        ' Always runs after DoWork, including when the connection failed and was only logged.
        Call StartConnectionCompleted()
    End Sub

    Private Sub TmrRefreshUI_Tick(sender As Object, e As EventArgs) Handles tmrRefreshUI.Tick
        Try
            ' Shows the latest text the workers left in pstrStatusLabel. Updating the label only
            ' from this tick keeps control access on the UI thread.
            ssStatusLabel.Text = pstrStatusLabel
        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub

    Private Sub BgwDisconnect_DoWork(sender As Object, e As DoWorkEventArgs) Handles bgwDisconnect.DoWork
        Call SendDisconnectRequest()
    End Sub

    Private Sub BgwDisconnect_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles bgwDisconnect.RunWorkerCompleted
        Call StartDisconnectCompleted()
    End Sub


    Private Sub BtnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Try
            ' Closing the form is the only action. Running workers are not stopped here.
            Me.Close()

        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub

    Private Sub BgwStartDeviceDiscoveryRequest_DoWork(sender As Object, e As DoWorkEventArgs) Handles bgwStartDeviceDiscoveryRequest.DoWork
        ' Chooses the async multicast discovery or the older request. In both cases, completion
        ' starts bgwGetDiscoveredDeviceList.
        If pInitSettings.EnableMulticastDownload AndAlso p_ToolMode = EnuToolMode.TransferToDevice Then
            DiscoverControllerList_Async().GetAwaiter().GetResult()
        Else
            Call StartDeviceDiscoveryRequest()
        End If
    End Sub

    Private Sub BgwStartDeviceDiscoveryRequest_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles bgwStartDeviceDiscoveryRequest.RunWorkerCompleted
        bgwGetDiscoveredDeviceList.RunWorkerAsync()
    End Sub

    Private Sub BgwGetDiscoveredDeviceList_DoWork(sender As Object, e As DoWorkEventArgs) Handles bgwGetDiscoveredDeviceList.DoWork

        ' In multicast mode the list is not fetched here. The worker waits while the discovery
        ' request worker is still busy, checking once a second. Counter goes from 0 to 30, so the
        ' wait is at most 31 seconds.
        If pInitSettings.EnableMulticastDownload AndAlso p_ToolMode = EnuToolMode.TransferToDevice Then
            Dim counter As Integer
            If bgwStartDeviceDiscoveryRequest.IsBusy Then
                While bgwStartDeviceDiscoveryRequest.IsBusy And counter <= 30
                    Thread.Sleep(1000)
                    counter += 1
                End While
            End If
        Else
            Call GetDiscoveredDeviceList()
        End If

    End Sub

    Private Sub BgwGetDiscoveredDeviceList_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles bgwGetDiscoveredDeviceList.RunWorkerCompleted
        Dim rowIndex As Integer = 0
        ' Applies pallDiscoveredDevices to the grid on the UI thread. This must happen before the
        ' multicast device info worker below starts.
        Call GetDiscoveredDeviceListCompleted(pallDiscoveredDevices, rowIndex)

        If pInitSettings.EnableMulticastDownload AndAlso p_ToolMode = EnuToolMode.TransferToDevice Then
            ' In multicast transfer to device, device info is fetched only after the discovered
            ' list has been applied to the grid. The worker writes the rows the grid shows: the grid
            ' takes them in once it has finished (Mono's grid breaks when changed from another thread).
            MobjControllerList.DeviceList_BS.RaiseListChangedEvents = False
            StartBackgroundWorker(BgwGetDiscoveredDeviceInfo)
        End If

    End Sub

    Private Sub BgwDownload_DoWork(sender As Object, e As DoWorkEventArgs) Handles bgwDownload.DoWork
        Try
            Dim loadOperationToScan As OperationType

            ' Only the Download transfer type does work. UpLoad has no branch body.
            Select Case pobjControllerInfo.TransferType
                Case ModMain.EnuControllerTransferType.Download
                    ' With entries in p_controllersInfo, the download runs once with the operation
                    ' type already set on the info object.
                    If p_controllersInfo.Count > 0 Then
                        Call DownloadOperation(pobjControllerInfo)
                    Else
                        Dim operationScanComplete As Boolean = False

                        ' Otherwise the operations are tried in a fixed order: Binary, then Logic,
                        ' then Attribute. Only the first that is both required and selected runs,
                        ' and its oSelected is cleared, so a later run of this worker moves on to
                        ' the next one.
                        If Not operationScanComplete Then
                            loadOperationToScan = SolreTra.Garvevex.DataAccess.Synchronization.Common.OperationType.Binary
                            Dim dtRowOperation_Binary As DataSet_Info.dtOperationRow = pobjControllerInfo.LoadOperation.FindByID(SolreTra.Garvevex.DataAccess.Synchronization.Common.OperationType.Binary)
                            If ((dtRowOperation_Binary IsNot Nothing) AndAlso (dtRowOperation_Binary.IsRequired = True) AndAlso (dtRowOperation_Binary.oSelected = True)) Then
                                pobjControllerInfo.OperationType = loadOperationToScan
                                Call DownloadOperation(pobjControllerInfo)
                                dtRowOperation_Binary.oSelected = False
                                operationScanComplete = True
                            End If
                        End If


                        If Not operationScanComplete Then
                            loadOperationToScan = SolreTra.Garvevex.DataAccess.Synchronization.Common.OperationType.Logic
                            Dim dtRowOperation_Logic As DataSet_Info.dtOperationRow = pobjControllerInfo.LoadOperation.FindByID(SolreTra.Garvevex.DataAccess.Synchronization.Common.OperationType.Logic)
                            If ((dtRowOperation_Logic IsNot Nothing) AndAlso (dtRowOperation_Logic.IsRequired = True) AndAlso (dtRowOperation_Logic.oSelected = True)) Then
                                pobjControllerInfo.OperationType = loadOperationToScan
                                Call DownloadOperation(pobjControllerInfo)
                                dtRowOperation_Logic.oSelected = False
                                operationScanComplete = True
                            End If
                        End If


                        If Not operationScanComplete Then
                            loadOperationToScan = SolreTra.Garvevex.DataAccess.Synchronization.Common.OperationType.Attribute
                            Dim dtRowOperation_Attribute As DataSet_Info.dtOperationRow = pobjControllerInfo.LoadOperation.FindByID(SolreTra.Garvevex.DataAccess.Synchronization.Common.OperationType.Attribute)
                            If ((dtRowOperation_Attribute IsNot Nothing) AndAlso (dtRowOperation_Attribute.IsRequired = True) AndAlso (dtRowOperation_Attribute.oSelected = True)) Then
                                ' The Attribute row runs as Attribute when sending to the device,
                                ' and as ObjectProperty when reading back to the computer. In
                                ' other modes the operation type is left unchanged.
                                Select Case p_ToolMode
                                    Case EnuToolMode.TransferToDevice
                                        pobjControllerInfo.OperationType = SolreTra.Garvevex.DataAccess.Synchronization.Common.OperationType.Attribute
                                    Case EnuToolMode.TransferToComputer
                                        pobjControllerInfo.OperationType = SolreTra.Garvevex.DataAccess.Synchronization.Common.OperationType.ObjectProperty
                                End Select

                                Call DownloadOperation(pobjControllerInfo)
                                dtRowOperation_Attribute.oSelected = False
                                operationScanComplete = True
                            End If
                        End If

                    End If



                Case ModMain.EnuControllerTransferType.UpLoad
            End Select
        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub

    Private Sub BgwDownload_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles bgwDownload.RunWorkerCompleted
        Try

            Select Case p_ToolMode
                Case EnuToolMode.TransferToDevice
                    ' The text shows the current attempt against the configured maximum, for
                    ' example "Attempt 2/3".
                    pstrStatusLabel = "Downloading Controller(s)...   Attempt " & p_DownloadAttempt.ToString & "/" & pInitSettings.MaxNumberOfAttempts.ToString
                Case EnuToolMode.TransferToComputer
                    pstrStatusLabel = "Uploading Controller(s)...   Attempt " & p_DownloadAttempt.ToString & "/" & pInitSettings.MaxNumberOfAttempts.ToString
                Case EnuToolMode.ReadWriteAttribute
                    pstrStatusLabel = "Reading/Writing Attribute(s)"
            End Select

            tmrRefreshUI.Enabled = True
            tmrRefreshDownloadStatus.Enabled = True

            Call ShowWaitSignal(True)

            ' NeedRefresh keeps the download status timer polling the command status after this
            ' handler returns.
            pobjCommandStatus.NeedRefresh = True 'Set the indication to keep monitoring the command status

            ' Selects the grid row of the device being processed. The match uses the key for the
            ' bus type set in InitByComunicationBusType.
            Call SelectDGVRowByBusType(p_ComunicationBusType, p_drDeviceList, MobjControllerList)

        Catch ex As Exception
            Call ShowWaitSignal(False)
            Call ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub

    'GET CONTROLLER INFORMATION

    Private Sub BgwGetControllerInfo_DoWork(sender As Object, e As DoWorkEventArgs) Handles bgwGetControllerInfo.DoWork

        ' In multicast TransferToDevice mode the worker blocks on the async info fetch. Otherwise
        ' it calls GetControllerInfo for the current pobjControllerInfo. Both paths end in
        ' GetControllerInfoCompleted.
        If pInitSettings.EnableMulticastDownload AndAlso p_ToolMode = EnuToolMode.TransferToDevice Then
            GetControllerInfo_Async().GetAwaiter().GetResult()
        Else
            Call GetControllerInfo(pobjControllerInfo)
        End If
    End Sub

    Private Sub BgwGetControllerInfo_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles bgwGetControllerInfo.RunWorkerCompleted
        Call GetControllerInfoCompleted()
    End Sub

    Private Sub BtnFinish_Click(sender As Object, e As EventArgs) Handles BtnDownload.Click
        Try
            ' Sets the action to Download and jumps straight to step 3 from any step, keeping the
            ' step being left as the previous one.
            p_ToolActionType = EnuToolActionType.Download
            m_PreviousStep = m_CurrentStep
            m_CurrentStep = 3
            Call HandleStep(m_CurrentStep, m_PreviousStep)

        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub
#End Region

End Class
