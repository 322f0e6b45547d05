' Handles the main form's events for choosing the connection and tool mode, signing in to an NxE
' pass-through host, reading one attribute, and showing download progress on a timer. The NxE
' sign-in is a chain. The login button or the Enter key calls GetSupervisoryList. When
' bgwGetSupervisoryList completes, it fills the supervisory-device combo and selects its first
' item. That selection calls GetTrunkList, and the bgwGetTrunkList completion fills the trunk
' combo and ends the busy state. Results pass from the background workers to their completion
' handlers through shared form fields such as p_SupervDeviceList, p_TrunkList and p_ObjectInfo,
' not through the event arguments. The bus type chosen by the selected tab later decides how the
' read-attribute object reference is built.
Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data
Imports System.IO
Imports DocumentFormat.OpenXml.Bibliography
Imports DocumentFormat.OpenXml.Drawing.Diagrams
Imports Garvevex.FCAccess
Imports SolreTra.Tools.Garvevex.DeviceLoading
Imports SolreTra.Tools.Garvevex.DeviceLoading.ExternalDatabase
Imports SolreTra.Tools.Garvevex.DeviceMessaging.Mce
Imports SolreTra.Tools.Garvevex.DeviceMessaging.Soap
Imports SolreTra.Tools.Garvevex.DeviceMessaging.Soap.Http
Imports SolreTra.Tools.Garvevex.Modeling.Control.Tagging
Imports SolreTra.Tools.Translations
Imports SolreTra.Tools.Useful
Imports Serilog
Imports W3c.Soap
Imports System.Runtime.InteropServices
Imports System.Net.NetworkInformation
Imports Microsoft.Extensions.Logging

Partial Public Class FrmMain
    Inherits Form

#Disable Warning IDE1006 ' Naming Styles

    ''' <summary>
    ''' Each tick takes one of two paths. Multicast download in transfer-to-device mode drains
    ''' queued progress into the grid and copies status values across. Any other combination either
    ''' checks command status in the background or moves the group download on.
    ''' </summary>
    Private Sub TmrRefreshDownloadStatus_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrRefreshDownloadStatus.Tick
        Try
            If pInitSettings.EnableMulticastDownload = True AndAlso p_ToolMode = EnuToolMode.TransferToDevice Then
                ApplyGridUpdate()

                ' GetChanges returns Nothing when no row is in the Modified state, and the Using
                ' block disposes the copied table it returns.
                Using TmpListOfDeviceRows As DataTable = p_DeviceList.GetChanges(DataRowState.Modified)
                    If TmpListOfDeviceRows IsNot Nothing Then
                        For Each LobjRow As DataRow In TmpListOfDeviceRows.Rows
                            ' The filter is built from the row's own RowIndex, for example
                            ' "RowIndex = 5". If no row matches, First throws, the Catch reports
                            ' it, and the AcceptChanges below is skipped for that tick.
                            Dim TmpQueryResult = MobjControllerList.Utils_DS.DeviceList.Select($"RowIndex = {LobjRow("RowIndex").ToString}").First
                            TmpQueryResult("DownloadStatus") = LobjRow("DownloadStatus")
                        Next
                    End If
                End Using

                MobjControllerList.Utils_DS.DeviceList.AcceptChanges() 'this commits the reference changes as the original. therefore rows will no longer be marked as modified. otherwise repopulating them again on the next refresh tick
            Else
                ' The IsBusy check keeps a later tick from starting the status worker again while
                ' an earlier check is still running.
                If pobjCommandStatus.NeedRefresh = True Then
                    If bgwCheckCommandStatus.IsBusy = False Then
                        StartBackgroundWorker(bgwCheckCommandStatus)
                    End If
                Else
                    ' With no refresh pending, the timer itself moves the grouped download forward
                    ' one call per tick.
                    DownloadMultiDevices_Groups()
                End If
            End If
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Applies each queued progress update that is not yet processed to its grid row, then removes
    ''' it from the shared queue. For example, if three entries are queued and one is already marked
    ''' Processed, the other two are applied and removed, and the marked one stays.
    ''' </summary>
    Private Sub ApplyGridUpdate()
        Try
            If p_ListOfUpdate IsNot Nothing AndAlso p_ListOfUpdate.Count > 0 Then
                Dim RowsToRemove As New List(Of ClsUpdateExt)
                ' Work runs over a snapshot list. Removing entries from p_ListOfUpdate therefore
                ' cannot disturb the enumeration, and entries added after the snapshot wait for
                ' the next tick.
                Dim ListOfUpdateToBeProcessed As List(Of ClsUpdateExt) = p_ListOfUpdate.ToList 'clone to avoid iteration issues

                For Each LobjUpdateExt As ClsUpdateExt In ListOfUpdateToBeProcessed.Where(Function(x) x.Processed = False)
                    ' If ProgressUpdateRow throws, the loop stops there, the Catch reports it, and
                    ' no entry from this pass is removed.
                    ProgressUpdateRow(LobjUpdateExt.Value)
                    LobjUpdateExt.Processed = True
                    RowsToRemove.Add(LobjUpdateExt)
                Next
                For Each LobjRemove As ClsUpdateExt In RowsToRemove
                    p_ListOfUpdate.Remove(LobjRemove)
                Next
            End If
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

    End Sub

    Private Sub MobjThreadUtils_ThreadDone(ByVal Result As String) Handles MobjThreadUtils.ThreadDone
        Try


        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Tries three things in order. First the shell opens the installed manual. If that throws, the
    ''' in-app PDF form opens it. If that also fails, a message is shown. A separate message covers
    ''' the case where the file does not exist. Each path puts the cursor back to Default.
    ''' </summary>
    Private Sub MnuHelpShowUserManual_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpShowUserManual.Click
        Try
            ' The path is the all-users application folder plus "\Docs\APLT_User_Manual.pdf",
            ' joined by plain string concatenation.
            Dim pdf_filepath As String = pGlobalInfo.AllUsersAppPath & "\Docs\" & "APLT_User_Manual.pdf"

            If File.Exists(pdf_filepath) = True Then
                Try
                    Me.Cursor = Cursors.WaitCursor

                    ' Any exception here, for example when no viewer is associated with PDF files,
                    ' falls through to the in-app viewer below. The wait cursor stays on until
                    ' that path resets it.
                    System.Diagnostics.Process.Start(pdf_filepath)

                    Me.Cursor = Cursors.Default
                Catch ex As Exception

                    Try
                        Dim LobjFrmPDF As New FrmShowPDF With {
                            .PDF_filename = pdf_filepath
                        }
                        LobjFrmPDF.Show()

                        Me.Cursor = Cursors.Default

                    Catch ex2 As Exception
                        Me.Cursor = Cursors.Default
                        MsgBox("Sorry, but it seems the tool Is Not able To show the following file:" & vbCrLf & vbCrLf & "File '" & pdf_filepath & "'" & vbCrLf, MsgBoxStyle.Exclamation, "Missing file")
                    End Try
                End Try

            Else
                MsgBox("Sorry, but it seems the following file has not been properly installed o your PC." & vbCrLf & vbCrLf & "File '" & pdf_filepath & "'" & vbCrLf, MsgBoxStyle.Exclamation, "Missing file")
            End If
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Maps the selected connection tab to a communication method and bus type. Only Direct
    ''' Ethernet uses BACnet/IP; the other four tabs use BACnet MS/TP. A tab that matches no case
    ''' leaves both values as they were.
    ''' </summary>
    Private Sub NtabConnectionParams_Selected(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TabControlEventArgs) Handles ntabConnectionParams.Selected
        Try
            Dim LstrTabName As String = e.TabPage.Name
            Select Case LstrTabName
                Case tpgDirectEthernet.Name
                    p_ComunicationMethod = EnuComunicationMethod.DirectEthernet
                    p_ComunicationBusType = EnuComunicationBusType.BACnet_IP
                Case tpgNxEPassthru.Name
                    p_ComunicationMethod = EnuComunicationMethod.NxEPassThru
                    p_ComunicationBusType = EnuComunicationBusType.BACnet_MSTP
                Case tpgBACnetRouter.Name
                    p_ComunicationMethod = EnuComunicationMethod.BACnetRouter
                    p_ComunicationBusType = EnuComunicationBusType.BACnet_MSTP
                Case tpgBluetooth.Name
                    p_ComunicationMethod = EnuComunicationMethod.Bluetooth
                    p_ComunicationBusType = EnuComunicationBusType.BACnet_MSTP
                Case tpgZigBee.Name
                    p_ComunicationMethod = EnuComunicationMethod.ZigBee
                    p_ComunicationBusType = EnuComunicationBusType.BACnet_MSTP
            End Select
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the worker thread. It builds the supervisor-list request from the shared host, port,
    ''' credential and HTTP fields, sends it through the bridge, and leaves the parsed list in
    ''' p_SupervDeviceList for the completion handler.
    ''' </summary>
    Private Sub BgwGetSupervisoryList_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bgwGetSupervisoryList.DoWork
        Try
            Dim LstrRequest As String = BuildGetSupervisorListRequest(p_Host, p_Port, p_UserName, p_Password, p_IsHTTP)
            Dim LstrResponse As String = mobjBridge.Request(LstrRequest)

            p_SupervDeviceList = GetSupervisoryDeviceList(LstrResponse)
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    Private Sub BgwGetSupervisoryList_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwGetSupervisoryList.RunWorkerCompleted
        Try
            ' A list that is not Nothing counts as a successful login. The error marks on both
            ' credential boxes are cleared before the combo is refilled.
            If p_SupervDeviceList IsNot Nothing Then
                'Reset Error Provider controls
                ErrorProvider.SetError(txtNxEPassthru_UserName, "")
                txtNxEPassthru_UserName.BackColor = SystemColors.Window

                'Reset Error Provider controls
                ErrorProvider.SetError(txtNxEPassthru_Password, "")
                txtNxEPassthru_Password.BackColor = SystemColors.Window

                ' The loading flag is raised only while items are added. It is lowered again
                ' before SelectedIndex is set below.
                m_IsLoading_SupervisoryDevice = True

                cmbNxEPassthru_SupervDevice.Items.Clear()
                ' The trunk combo is emptied too, because its entries belong to the supervisory
                ' device chosen before.
                cmbNxEPassthru_Trunk.Items.Clear()

                ' Items are added directly rather than bound. The combo shows each item's UserName
                ' property.
                cmbNxEPassthru_SupervDevice.DisplayMember = "UserName"
                cmbNxEPassthru_SupervDevice.ValueMember = "DeviceName"

                For Each LobjSupervDevice As SupervisoryDeviceInfo In p_SupervDeviceList
                    cmbNxEPassthru_SupervDevice.Items.Add(LobjSupervDevice)
                Next
                m_IsLoading_SupervisoryDevice = False

                If cmbNxEPassthru_SupervDevice.Items.Count > 0 Then
                    ' After Clear the index is -1, so setting it to 0 always raises
                    ' SelectedIndexChanged. That handler starts the trunk load, and the busy state
                    ' then ends in the trunk completion handler.
                    cmbNxEPassthru_SupervDevice.SelectedIndex = 0
                    cmbNxEPassthru_SupervDevice.Enabled = True
                Else
                    ' With no supervisory device no trunk list is loaded, so the busy state ends
                    ' here as it does after the trunk list.
                    EnableNxEPassThruLoginControls(True)
                    Me.Cursor = Cursors.Default
                    panLeftPanel.Enabled = True
                End If
            Else
                ' A failed login is shown as the same decoded return-code text on both the user
                ' name and password boxes, marked in yellow. After that the login controls are
                ' handed back to the user.
                If p_GetSupervisoryDeviceListStatus <> EnuJALBERIOReturnCodes.Success Then
                    Dim LstrErrMessage As String = ClsEnum.GetJALBERIOErrorDescription(p_GetSupervisoryDeviceListStatus)
                    ErrorProvider.SetError(txtNxEPassthru_UserName, LstrErrMessage)
                    txtNxEPassthru_UserName.BackColor = Color.Yellow
                    ErrorProvider.SetError(txtNxEPassthru_Password, LstrErrMessage)
                    txtNxEPassthru_Password.BackColor = Color.Yellow

                    EnableNxEPassThruLoginControls(True)
                    Me.Cursor = Cursors.Default
                    panLeftPanel.Enabled = True
                End If
            End If
        Catch ex As Exception
            ' The cursor is reset here, but the login controls and left panel keep whatever state
            ' they had when the exception occurred.
            Me.Cursor = Cursors.Default
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub


    Private Sub CmbNxEPassthru_SupervDevice_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cmbNxEPassthru_SupervDevice.SelectedIndexChanged
        ' Every selection change reloads the trunks, including the one set by code after the
        ' supervisory list loads.
        GetTrunkList()
    End Sub

    Private Sub BgwGetTrunkList_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bgwGetTrunkList.DoWork
        ' The module-level GetTrunkList is called explicitly. The completion handler then reads
        ' the trunks from p_TrunkList.
        ModMain.GetTrunkList()
    End Sub

    ''' <summary>
    ''' Unlike the supervisory completion, this handler always ends the busy state, whether or not a
    ''' trunk list was returned.
    ''' </summary>
    Private Sub BgwGetTrunkList_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwGetTrunkList.RunWorkerCompleted
        Try
            If p_TrunkList IsNot Nothing Then
                m_IsLoading_TrunkList = True

                cmbNxEPassthru_Trunk.Items.Clear()

                cmbNxEPassthru_Trunk.DisplayMember = "TrunkDisplayName"
                cmbNxEPassthru_Trunk.ValueMember = "TrunkNumber"

                For Each lobjTrunk As ClsTrunkInfo In p_TrunkList
                    cmbNxEPassthru_Trunk.Items.Add(lobjTrunk)
                Next

                m_IsLoading_TrunkList = False

                If cmbNxEPassthru_Trunk.Items.Count > 0 Then
                    ' The last trunk is preselected. With three trunks, for example, index 2 is
                    ' chosen.
                    Dim LintLastTrunk As Int32 = cmbNxEPassthru_Trunk.Items.Count - 1
                    cmbNxEPassthru_Trunk.SelectedIndex = LintLastTrunk
                    cmbNxEPassthru_Trunk.Enabled = True

                    'Since now we should have everything filled we enable the Next button
                    btnNext.Enabled = True
                End If
            End If

            ' This also enables both combos, even when the trunk list came back empty.
            EnableNxEPassThruLoginControls(True)
            Me.Cursor = Cursors.Default
            panLeftPanel.Enabled = True
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' True means idle: the progress bar is hidden, its marquee speed is set to 0, and the inputs
    ''' are enabled. False shows the bar animating at speed 50 and disables the host, credential,
    ''' supervisory and trunk controls.
    ''' </summary>
    Private Sub EnableNxEPassThruLoginControls(ByVal action As Boolean)
        Try
            prbNxEPassthru_LoginProgress.Visible = Not action
            prbNxEPassthru_LoginProgress.MarqueeAnimationSpeed = If(action = True, 0, 50)
            btnNxEPassthru_Login.Enabled = action
            cmbNxEPassthru_HostName.Enabled = action
            btnNxEPassthru_HostName_Lookup.Enabled = action
            txtNxEPassthru_UserName.Enabled = action
            txtNxEPassthru_Password.Enabled = action
            cmbNxEPassthru_SupervDevice.Enabled = action
            cmbNxEPassthru_Trunk.Enabled = action
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    Private Sub BtnNxEPassthru_Login_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNxEPassthru_Login.Click
        ' The Enter key in either credential box starts the same request chain.
        GetSupervisoryList()
    End Sub

    ''' <summary>
    ''' Works as a pair with the TextChanged handler below to give the host combo a placeholder
    ''' prompt. The prompt string must stay identical in both handlers for the check to match.
    ''' </summary>
    Private Sub TxtHostName_handleInitText(sender As Object, e As EventArgs) Handles cmbNxEPassthru_HostName.Enter
        Try
            If DirectCast(sender, System.Windows.Forms.Control).Text = "Enter Host Name or IP Address" Then
                ' Clear the text when the TextBox receives focus
                DirectCast(sender, System.Windows.Forms.Control).Text = String.Empty
                DirectCast(sender, System.Windows.Forms.Control).Font = New Font(DirectCast(sender, System.Windows.Forms.Control).Font.Name, DirectCast(sender, System.Windows.Forms.Control).Font.Size, FontStyle.Italic)
            Else
                DirectCast(sender, System.Windows.Forms.Control).Font = New Font(DirectCast(sender, System.Windows.Forms.Control).Font.Name, DirectCast(sender, System.Windows.Forms.Control).Font.Size, FontStyle.Regular)
            End If
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    Private Sub TxtNxEPassthru_HostName_TextChanged(sender As Object, e As EventArgs) Handles cmbNxEPassthru_HostName.TextChanged
        Try
            If DirectCast(sender, System.Windows.Forms.Control).Text.Length = 0 Then
                DirectCast(sender, System.Windows.Forms.Control).Font = New Font(DirectCast(sender, System.Windows.Forms.Control).Font.Name, DirectCast(sender, System.Windows.Forms.Control).Font.Size, FontStyle.Italic)
                ' An emptied combo gets the prompt back in italics, while any real text is shown
                ' in the regular style.
                DirectCast(sender, System.Windows.Forms.Control).Text = "Enter Host Name or IP Address"
            Else
                DirectCast(sender, System.Windows.Forms.Control).Font = New Font(DirectCast(sender, System.Windows.Forms.Control).Font.Name, DirectCast(sender, System.Windows.Forms.Control).Font.Size, FontStyle.Regular)
            End If

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    Private Sub BtnNxEPassthru_HostName_Lookup_Click(sender As Object, e As EventArgs) Handles btnNxEPassthru_HostName_Lookup.Click
        ' The dialog is modal. When its host list changes, the HostList_Changed event reloads the
        ' host combo from the tHost reference table.
        FrmHostDefinition.ShowDialog()
    End Sub

    Private Sub FrmHostDefinition_HostList_Changed() Handles FrmHostDefinition.HostList_Changed
        LoadHostCombo(cmbNxEPassthru_HostName, pRefData_DS.tHost)
    End Sub

    ''' <summary>
    ''' Keeps the Direct Ethernet and BACnet router interface combos on the same index. Because
    ''' SelectedIndexChanged fires only when the index actually changes, the two handlers do not
    ''' call each other in a loop. This assumes both combos list the interfaces in the same order.
    ''' An index outside the other combo's range throws and is reported by the Catch.
    ''' </summary>
    Private Sub CmbDirectEthernet_NetworkInterface_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbDirectEthernet_NetworkInterface.SelectedIndexChanged
        Try
            cmbBACnetRouter_NetworkInterface.SelectedIndex = DirectCast(sender, System.Windows.Forms.ComboBox).SelectedIndex
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    Private Sub CmbBACnetRouter_NetworkInterface_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbBACnetRouter_NetworkInterface.SelectedIndexChanged
        Try
            cmbDirectEthernet_NetworkInterface.SelectedIndex = DirectCast(sender, System.Windows.Forms.ComboBox).SelectedIndex
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves both the user name and password boxes, so Enter in either of them starts
    ''' the login.
    ''' </summary>
    Private Sub TxtNxEPassthru_Password_KeyDown(sender As Object, e As KeyEventArgs) Handles txtNxEPassthru_UserName.KeyDown, txtNxEPassthru_Password.KeyDown
        Try
            If e.KeyCode = Keys.Enter Then
                GetSupervisoryList()
            End If
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

    End Sub

    ''' <summary>
    ''' Any edit to either credential box clears the error marks on both, because a failed login
    ''' marks both together.
    ''' </summary>
    Private Sub TxtNxEPassthru_UserName_TextChanged(sender As Object, e As EventArgs) Handles txtNxEPassthru_UserName.TextChanged, txtNxEPassthru_Password.TextChanged
        Try
            'Reset Error Provider controls
            ErrorProvider.SetError(txtNxEPassthru_UserName, "")
            txtNxEPassthru_UserName.BackColor = SystemColors.Window

            'Reset Error Provider controls
            ErrorProvider.SetError(txtNxEPassthru_Password, "")
            txtNxEPassthru_Password.BackColor = SystemColors.Window

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub


    ''' <summary>
    ''' One handler serves all four mode buttons. It runs twice per switch, once for the button that
    ''' is unchecked and once for the one that is checked, and both runs reach the same result.
    ''' OnlineCommand is the fallback when none of the other three buttons is checked.
    ''' </summary>
    Private Sub RabMode_TransferToDevice_CheckedChanged(sender As Object, e As EventArgs) Handles RabMode_TransferToDevice.CheckedChanged, RabMode_ReadWriteAttr.CheckedChanged, RabMode_TransferToComputer.CheckedChanged, RabMode_OnlineCommand.CheckedChanged
        Try
            If RabMode_TransferToDevice.Checked = True Then
                p_ToolMode = EnuToolMode.TransferToDevice
            ElseIf RabMode_TransferToComputer.Checked = True Then
                p_ToolMode = EnuToolMode.TransferToComputer
            ElseIf RabMode_ReadWriteAttr.Checked = True Then
                p_ToolMode = EnuToolMode.ReadWriteAttribute
            Else
                p_ToolMode = EnuToolMode.OnlineCommand
            End If

            ' Exactly one action button group is visible for each mode; the read and write buttons
            ' share the attribute mode.
            BtnDownload.Visible = (p_ToolMode = EnuToolMode.TransferToDevice)
            BtnUpload.Visible = (p_ToolMode = EnuToolMode.TransferToComputer)
            btnReadAttribute.Visible = (p_ToolMode = EnuToolMode.ReadWriteAttribute)
            btnWriteAttribute.Visible = (p_ToolMode = EnuToolMode.ReadWriteAttribute)
            BtnOnlineCommand.Visible = (p_ToolMode = EnuToolMode.OnlineCommand)

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

    End Sub

    Private Sub ShowCAFObjectSelectorToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ShowCAFObjectSelectorToolStripMenuItem.Click
        ' The selector is created once and then reused. A form shown with ShowDialog is hidden
        ' rather than disposed when it closes, so its state carries over between openings.
        If p_CAFObjSelector Is Nothing Then
            p_CAFObjSelector = New FrmCAFObjSelector()
        End If
        p_CAFObjSelector.ShowDialog()
    End Sub

    Private Sub BtnReadAttribute_Click(sender As Object, e As EventArgs) Handles btnReadAttribute.Click
        Try
            ' A view type of 0 or below is the BASIC view, where reading attributes is refused.
            If p_DeviceViewType > 0 Then
                p_ToolActionType = EnuToolActionType.ReadAttribute

                'Move forward to the ReadWriteAttributes form
                m_PreviousStep = m_CurrentStep
                ' Step 3 is passed to HandleStep together with the step being left, so HandleStep
                ' knows both where it comes from and where it goes.
                m_CurrentStep = 3
                HandleStep(m_CurrentStep, m_PreviousStep)
            Else
                MsgBox("This feature is NOT available using the 'BASIC' view." & vbCrLf & vbCrLf & "Please go back, select a different view and try again.", MsgBoxStyle.Information, "APLT - Read Attributes")
            End If
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    Private Sub BtnWriteAttribute_Click(sender As Object, e As EventArgs) Handles btnWriteAttribute.Click
        Try
            ' Writing is allowed only when the device list data passes validation; reading has no
            ' such check.
            If MobjControllerList.IsValidDeviceListData(False, True) = True Then
                p_ToolActionType = EnuToolActionType.WriteAttribute

                'Move forward to the ReadWriteAttributes form
                m_PreviousStep = m_CurrentStep
                m_CurrentStep = 3
                HandleStep(m_CurrentStep, m_PreviousStep)
            Else
                MsgBox("There are a few values that are not valid." & vbCrLf & vbCrLf & "Please check & fix them. Then try again.", MsgBoxStyle.Information, "APLT - Write Attributes")
            End If
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the object reference from the bus type. With BACnet/IP and instance 17, the prefix is
    ''' "/$MSTP:0:i.17". With MS/TP it is "/$MSTP:1:" followed by the MAC address. In both cases the
    ''' object's Reference is appended. Any other bus type leaves the reference empty.
    ''' </summary>
    Private Sub BgwReadAttribute_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgwReadAttribute.DoWork
        Try
            Dim LstrObjRef As String = ""

            Select Case p_ComunicationBusType
                Case EnuComunicationBusType.BACnet_IP
                    LstrObjRef = "/$MSTP:0:i." & pobjControllerInfo.InstanceNumber.ToString & p_ObjectInfo.Reference

                Case EnuComunicationBusType.BACnet_MSTP
                    LstrObjRef = "/$MSTP:1:" & pobjControllerInfo.MacAddress.ToString & p_ObjectInfo.Reference

            End Select

            Dim LstrProp As String = p_ObjectInfo.PropertyID.ToString

            Dim LstrReadRequest As String = BuildReadAttrRequest(LstrObjRef, LstrProp)

            ' An empty request is never sent; the response is set to empty so that the completion
            ' handler still has a defined value.
            If Not String.IsNullOrEmpty(LstrReadRequest) Then
                p_ObjectInfo.Read_Response = mobjBridge.Request(LstrReadRequest)
            Else
                p_ObjectInfo.Read_Response = String.Empty
            End If
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub


    ''' <summary>
    ''' Stores the read result in the current device row. The full value is stored when the status
    ''' is "OK". On failure, ENUM and BOOLEAN properties get the fixed code -98, and any other type
    ''' gets the returned text cut to the column's MaxLength. With a MaxLength of 10 and 25
    ''' characters of text, for example, the first 10 are kept.
    ''' </summary>
    Private Sub BgwReadAttribute_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwReadAttribute.RunWorkerCompleted
        Try
            Try
                p_ObjectInfo.IsReady = True
                Dim LobjColor As Color = Color.White
                Dim LstrContToShow As String = ""

                If p_ObjectInfo.Read_StatusResult = "OK" Then
                    LobjColor = Color.LightGreen
                    LstrContToShow = p_ObjectInfo.PropertyValue

                    p_drDeviceList(p_DeviceListColumnName) = LstrContToShow
                Else
                    LobjColor = Color.Yellow
                    LstrContToShow = p_ObjectInfo.PropertyValue

                    If p_ObjectInfo.PropertyDataType.ToUpper() = "ENUM" Or p_ObjectInfo.PropertyDataType.ToUpper() = "BOOLEAN" Then
                        ' The grid column's enum list is checked for an entry coded -98 before the
                        ' row is set to that code, so the combo cell has a value it can display.
                        CheckDummyErrorEnumInDatagridColumn(MobjControllerList.dgvMain, "_dgv" & p_DeviceListColumnName, -98, LstrContToShow)
                        p_drDeviceList(p_DeviceListColumnName) = -98
                    Else
                        p_drDeviceList(p_DeviceListColumnName) = Strings.Left(LstrContToShow, p_drDeviceList.Table.Columns(p_DeviceListColumnName).MaxLength)
                    End If

                End If
            Catch ex As Exception
                ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
            End Try
        Finally
            ' Runs even when storing the value fails, so the read/write sequence still moves on
            ' after an error.
            ReadWriteDatarowColumn()
        End Try

    End Sub

End Class
#Enable Warning IDE1006 ' Naming Styles
