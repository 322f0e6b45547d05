' Handlers for the main form's background workers, timers and buttons that write device
' properties, plan and run multicast downloads, build the per-device CAF list, enable DHCP and
' change instance numbers. Most stages follow the same pattern: DoWork does the slow bus or bridge
' call on a worker thread and blocks on any async call, and RunWorkerCompleted copies the outcome
' into device list rows and starts the next stage. The stages share form fields rather than
' passing arguments: p_ObjectInfo, p_drDeviceList, pobjControllerInfo, p_DeviceList,
' p_InstanceNumbersAndCafs and p_UpdatedRows must be set before a worker starts and are read again
' when it completes. Exceptions are caught and passed to ErrHnd, so a failed step is logged and
' the handler returns instead of throwing.
Imports System.IO
Imports System.Threading
Imports System.Drawing
Imports System.ComponentModel
Imports System.IO.Ports
Imports System.Reflection
Imports System.Windows.Forms
Imports System.IO.Compression

Imports VB = Microsoft.VisualBasic

Imports SolreTra.Tools.Translations
Imports SolreTra.Tools.Switchboard

Imports SolreTra.Tools.Garvevex.Modeling.Control
Imports SolreTra.Tools.Garvevex.DeviceLoading
Imports SolreTra.Tools.Garvevex.DeviceMessaging
Imports SolreTra.Tools.Garvevex.DeviceMessaging.Soap
Imports SolreTra.Tools.Garvevex.DeviceMessaging.Soap.Http
Imports SolreTra.Tools.Garvevex.DeviceMessaging.Requests
Imports SolreTra.Tools.Garvevex.DeviceMessaging.Responses
Imports SolreTra.Tools.Garvevex.Applications.Controllers
Imports SolreTra.Tools.Packaging
Imports SolreTra.Tools.Packaging.Bundles.Bundle

Imports MEC = SolreTra.Tools.Garvevex.Constants
Imports MET = SolreTra.Tools.Garvevex.DataTypes
Imports MEO = SolreTra.Tools.Garvevex.Objects
Imports MEA = SolreTra.Tools.Garvevex.Applications
Imports MEX = SolreTra.Tools.Garvevex.Classes
Imports MEXC = SolreTra.Tools.Garvevex.Exceptions
Imports MEMA = SolreTra.Tools.Garvevex.Applications.Controllers
Imports MEMT = SolreTra.Tools.Garvevex.Types
Imports System.Net.Http


Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

#Region " Variables"

#End Region

#Region " Write attribute "

    ''' <summary>
    ''' Builds one write request from p_ObjectInfo and pobjControllerInfo and sends it through
    ''' mobjBridge. The reply is stored in p_ObjectInfo.Write_Response for the completion handler.
    ''' When no request is built, Write_Response is set to String.Empty and nothing is sent.
    ''' </summary>
    Private Sub BgwWriteAttribute_DoWork(sender As Object, e As DoWorkEventArgs) Handles bgwWriteAttribute.DoWork
        Try
            Dim deviceReference As String = ""
            Dim request As String = ""

            ' The property ID selects the request builder. For ID 2390 no branch runs, so request
            ' stays empty and no write is sent.
            Select Case p_ObjectInfo.PropertyID
                Case 2390

                ' 65530 is the same value as &HFFFA, the property that
                ' BgwUpdateInstanceNumber_DoWork writes. The device is addressed by
                ' Orig_InstNumber while the request carries the new InstanceNumber. The completion
                ' handler copies InstanceNumber into Orig_InstNumber only after an OK result.
                Case 65530
                    Select Case p_ComunicationBusType
                        Case EnuComunicationBusType.BACnet_IP
                            ' For example, Orig_InstNumber 1200 gives "/$MSTP:1:i.1200:8:4194303".
                            deviceReference = "/$MSTP:1:i." & pobjControllerInfo.Orig_InstNumber.ToString & ":8:4194303"
                        Case EnuComunicationBusType.BACnet_MSTP
                            deviceReference = "/$MSTP:1:" & pobjControllerInfo.MacAddress.ToString & ":8:4194303"
                    End Select
                    request = BuildWriteInstanceNumberRequest(deviceReference, pobjControllerInfo.InstanceNumber)

                ' For any other property, the device prefix is followed directly by the object's
                ' own Reference path. The IP form uses ":0:i." and the instance number; the MSTP
                ' form uses ":1:" and the MAC address.
                Case Else
                    Select Case p_ComunicationBusType
                        Case EnuComunicationBusType.BACnet_IP
                            deviceReference = "/$MSTP:0:i." & pobjControllerInfo.Orig_InstNumber.ToString & p_ObjectInfo.Reference
                        Case EnuComunicationBusType.BACnet_MSTP
                            deviceReference = "/$MSTP:1:" & pobjControllerInfo.MacAddress.ToString & p_ObjectInfo.Reference
                    End Select
                    ' An empty PropertyValue leaves request empty, so the write is skipped rather
                    ' than sent with no value.
                    If p_ObjectInfo.PropertyValue.Length > 0 Then request = BuildWriteAttrRequest(deviceReference, p_ObjectInfo)
            End Select

            If Not String.IsNullOrEmpty(request) Then
                p_ObjectInfo.Write_Response = mobjBridge.Request(request)
            Else
                p_ObjectInfo.Write_Response = String.Empty
            End If

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Marks the property as ready, then updates the device row from Write_StatusResult.
    ''' ReadWriteDatarowColumn is called from Finally, so it runs after success, after failure and
    ''' even if an update here throws.
    ''' </summary>
    Private Sub BgwWriteAttribute_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles bgwWriteAttribute.RunWorkerCompleted
        Try
            p_ObjectInfo.IsReady = True

            ' On "OK" the row is marked Done. For the instance number property, Orig_InstNumber
            ' takes the new value, so later writes address the device by its new number.
            If p_ObjectInfo.Write_StatusResult = "OK" Then
                p_drDeviceList.Status = "Done"
                Select Case p_ObjectInfo.PropertyID
                    Case 65530
                        p_drDeviceList.Orig_InstNumber = p_drDeviceList.InstanceNumber
                End Select
            Else
                ' On failure, ENUM and BOOLEAN columns are set to -99.
                ' CheckDummyErrorEnumInDatagridColumn is called first with the grid column name
                ' ("_dgv" plus the column, e.g. "_dgvMode") and the attempted value. For other
                ' types, the attempted value is written back into the row.
                If p_ObjectInfo.PropertyDataType.ToUpper() = "ENUM" Or p_ObjectInfo.PropertyDataType.ToUpper() = "BOOLEAN" Then
                    CheckDummyErrorEnumInDatagridColumn(MobjControllerList.dgvMain, "_dgv" & p_DeviceListColumnName, -99, p_ObjectInfo.PropertyValue)
                    p_drDeviceList(p_DeviceListColumnName) = -99
                Else
                    p_drDeviceList(p_DeviceListColumnName) = p_ObjectInfo.PropertyValue
                End If
            End If

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        Finally
            ReadWriteDatarowColumn()
        End Try
    End Sub

#End Region

#Region " Menu and buttons "

    Private Sub MnuEditDelete_Click(sender As Object, e As EventArgs) Handles mnuEditDelete.Click
    End Sub

    Private Sub BtnSetMAPDefault_Click(sender As Object, e As EventArgs) Handles btnSetMAPDefault.Click
        SetMAPDefault()
    End Sub

    ''' <summary>
    ''' Watches m_GetDowloadingActionsThread once per tick. m_numbOfCHK is incremented before the
    ''' test, so counting from 0, ticks 1 to 59 only check IsAlive. Tick 60 marks the CAF invalid
    ''' and aborts the thread.
    ''' </summary>
    Private Sub TmrCancelGetDowloadingActions_Tick(sender As Object, e As EventArgs) Handles TmrCancelGetDowloadingActions.Tick
        Try
            Dim isStillRunning As Boolean = False

            m_numbOfCHK += 1

            If m_numbOfCHK < 60 Then
                ' A finished thread leaves isStillRunning False, so the timer stops on this tick.
                If m_GetDowloadingActionsThread.IsAlive Then isStillRunning = True
            Else
                p_CAF_is_valid_for_device = False
                m_GetDowloadingActionsThread.Abort()
            End If

            If Not isStillRunning Then
                TmrCancelGetDowloadingActions.Enabled = False
                ' p_CAF_is_valid_for_device decides the next step, whether the thread set it or
                ' the timeout cleared it. A valid CAF starts the package worker. Otherwise the row
                ' is marked -99 with "NO ACTIONS" and control passes to
                ' GetMultiControllersDownloadActions.
                If p_CAF_is_valid_for_device Then
                    StartBackgroundWorker(bgwGetControllerPackage)
                Else
                    Dim statusMessage As String = "Device info not readable (possible comunication issue)"
                    p_drDeviceList.ProcessStatus = -99
                    p_drDeviceList.Status = statusMessage
                    p_drDeviceList.LoadActionDisplay = "NO ACTIONS"
                    GetMultiControllersDownloadActions(p_CurrentDeviceModelName)
                End If
            End If

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    Private Sub BtnUpload_Click(sender As Object, e As EventArgs) Handles BtnUpload.Click
        Try
            p_ToolActionType = EnuToolActionType.Upload
            ' The old step is saved before m_CurrentStep changes, so HandleStep receives both ends
            ' of the move to step 3.
            m_PreviousStep = m_CurrentStep
            m_CurrentStep = 3
            HandleStep(m_CurrentStep, m_PreviousStep)
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    Private Sub MnuTestClipboard_Click(sender As Object, e As EventArgs) Handles mnuTestClipboard.Click
    End Sub

#End Region

#Region " Multicast Handlers "

    ''' <summary>
    ''' GetAwaiter.GetResult keeps DoWork running until the schedule is submitted, so
    ''' RunWorkerCompleted fires only after submission. A task exception is rethrown here unwrapped
    ''' and caught below.
    ''' </summary>
    Private Sub BgwMulticastDownload_DoWork(sender As Object, e As DoWorkEventArgs) Handles BgwMulticastDownload.DoWork
        Try
            ModMulticast.SubmitPlannerSchedule_Async.GetAwaiter.GetResult()
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' The grid layout is resumed only while the results are merged into the grid's DeviceList,
    ''' then suspended again before the next group starts. Merge updates rows whose primary key
    ''' matches and adds the others. AcceptChanges then clears their changed state.
    ''' </summary>
    Private Sub BgwMulticastDownload_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles BgwMulticastDownload.RunWorkerCompleted

        Try

            ApplyGridUpdate()
            MobjControllerList.dgvMain.ResumeLayout()
            MobjControllerList.Utils_DS.DeviceList.Merge(p_DeviceList)
            MobjControllerList.Utils_DS.DeviceList.AcceptChanges()
            MobjControllerList.dgvMain.SuspendLayout()

            DownloadMultiDevices_Groups()


        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

    End Sub

    ''' <summary>
    ''' There is no Try here, so an exception from LoadPackages ends the worker and is reported
    ''' through the completed event's Error property.
    ''' </summary>
    Private Sub BgwLoadPackages_DoWork(sender As Object, e As DoWorkEventArgs) Handles BgwLoadPackages.DoWork
        LoadPackages()
    End Sub

    Private Sub BgwCalculatePlan_DoWork(sender As Object, e As DoWorkEventArgs) Handles BgwCalculatePlan.DoWork
        ' Blocks the worker until the plan is calculated, so p_Planner.DevicePlans is complete
        ' when RunWorkerCompleted reads it.
        CalculateDownloadPlan_Async.GetAwaiter.GetResult()
    End Sub

    ''' <summary>
    ''' Turns each DevicePlan into load operations on the shared pobjControllerInfo and copies the
    ''' resulting action text and status into that device's grid row. After the loop it closes the
    ''' wait state and starts gathering controller info again.
    ''' </summary>
    Private Sub BgwCalculatePlan_RunWorkerCompleted(sender As Object,
                                                    e As RunWorkerCompletedEventArgs) Handles BgwCalculatePlan.RunWorkerCompleted
        Try
            Dim drDevice As Utils_DS.DeviceListRow
            drDevice = Nothing

            For Each devPlan As DevicePlan In p_Planner.DevicePlans

                ' One pobjControllerInfo serves every plan, so InitLoadOperation is called for
                ' each plan before that plan's operations are added.
                pobjControllerInfo.InitLoadOperation()

                drDevice = GetDeviceListRow(MobjControllerList.Utils_DS.DeviceList, devPlan)
                If drDevice IsNot Nothing Then

                    ' Only plans with no excuse and at least one file plan get operations. Excused
                    ' plans still get their display and status set below.
                    If devPlan.Excuses = PlanExcuseType.None Then
                        'only proceed if device needs something... don't worry about 'mcast cancel' reason

                        If devPlan.FilePlans.Count > 0 Then

                            ' A file plan adds an operation only when it is Scheduled. Boot and
                            ' main code also set Force and Locked flags on the row. The first
                            ' argument orders the operations: 0 boot, 1 main, 2 application, 3
                            ' remote package, 4 radio code.
                            If devPlan.FilePlans.ContainsKey(FileOid.BootCode) Then
                                Dim objFilePlan As DevicePlanFile = devPlan.FilePlans(FileOid.BootCode)
                                If objFilePlan.Scheduled Then
                                    drDevice.ForceBootDownload = True
                                    drDevice.BootDownloadLocked = True
                                    pobjControllerInfo.InserUpdateLoadOperationDT(0, pobjControllerInfo.BootCodeVersion, "Not Started", EnuOperationType.DownloadBootCode, True)
                                End If
                            End If
                            If devPlan.FilePlans.ContainsKey(FileOid.MainCode) Then
                                Dim objFilePlan As DevicePlanFile = devPlan.FilePlans(FileOid.MainCode)
                                If objFilePlan.Scheduled Then
                                    drDevice.ForceMainDownload = True
                                    drDevice.MainDownloadLocked = True
                                    pobjControllerInfo.InserUpdateLoadOperationDT(1, pobjControllerInfo.FirmwareVersion, "Not Started", EnuOperationType.DownloadMainCode, True)
                                End If
                            End If
                            ' Moi and Mao both map to slot 2 and DownloadApplication, versioned by
                            ' p_CAFVersion.
                            If devPlan.FilePlans.ContainsKey(FileOid.Moi) Then
                                Dim objFilePlan As DevicePlanFile = devPlan.FilePlans(FileOid.Moi)
                                If objFilePlan.Scheduled Then
                                    pobjControllerInfo.InserUpdateLoadOperationDT(2, p_CAFVersion, "Not Started", EnuOperationType.DownloadApplication, True)
                                End If
                            End If
                            If devPlan.FilePlans.ContainsKey(FileOid.Mao) Then
                                Dim objFilePlan As DevicePlanFile = devPlan.FilePlans(FileOid.Mao)
                                If objFilePlan.Scheduled Then
                                    pobjControllerInfo.InserUpdateLoadOperationDT(2, p_CAFVersion, "Not Started", EnuOperationType.DownloadApplication, True)
                                End If
                            End If
                            If devPlan.FilePlans.ContainsKey(FileOid.RemotePackage) Then
                                Dim objFilePlan As DevicePlanFile = devPlan.FilePlans(FileOid.RemotePackage)
                                If objFilePlan.Scheduled Then
                                    pobjControllerInfo.InserUpdateLoadOperationDT(3, p_CAFVersion, "Not Started", EnuOperationType.DownloadRemotePackage, True)
                                End If
                            End If
                            If devPlan.FilePlans.ContainsKey(FileOid.RadioCode) Then
                                Dim objFilePlan As DevicePlanFile = devPlan.FilePlans(FileOid.RadioCode)
                                If objFilePlan.Scheduled Then
                                    pobjControllerInfo.InserUpdateLoadOperationDT(4, p_CAFVersion, "Not Started", EnuOperationType.DownloadRadioCode, True)
                                End If
                            End If
                        End If

                    End If

                    pobjControllerInfo.UpdateLoadActionString()
                    drDevice.LoadActionString = pobjControllerInfo.LoadActionString
                    ' An empty action string sets ProcessStatus to -1.
                    If drDevice.LoadActionString.Length = 0 Then
                        drDevice.ProcessStatus = -1
                    End If
                    pobjControllerInfo.UpdateLoadActionDisplay()
                    drDevice.LoadActionDisplay = pobjControllerInfo.LoadActionDisplay

                    ' The comparison uses this exact text. When nothing is downloaded and the plan
                    ' has an excuse, the excuse's text replaces the display. The row is then
                    ' marked SKIPPED with ProcessStatus -1.
                    If drDevice.LoadActionDisplay = "NOTHING TO DONWLOAD" Then
                        If devPlan.Excuses <> PlanExcuseType.None Then
                            drDevice.LoadActionDisplay = GetLoadActionDisplay(devPlan.Excuses)
                        End If
                        drDevice.DownloadStatus = "SKIPPED"
                        drDevice.ProcessStatus = -1
                    Else
                        drDevice.DownloadStatus = ""
                    End If


                    MobjControllerList.Utils_DS.DeviceList.AcceptChanges()
                Else
                    ' A plan with no matching row is logged with its device fragment, and the loop
                    ' moves on.
                    ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, "Cannot find device for " & devPlan.Device.DeviceFragment, False)
                End If

            Next

            tmrRefreshUI.Enabled = False

            ShowWaitSignal(False)
            ' p_InstanceNumbersAndCafs is emptied before the next round of info gathering refills
            ' it.
            p_InstanceNumbersAndCafs.Clear()
            GetMultiControllersInfo_Groups()


        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the CAF named by DownloadCAFFilename and queues the current row under its instance
    ''' number. A name ending in ".caf", in any case, is opened as a zip and the first entry is
    ''' parsed. Any other file is parsed directly.
    ''' </summary>
    Private Sub BgwBuildControllerList_DoWork(sender As Object, e As DoWorkEventArgs) Handles BgwBuildControllerList.DoWork
        Try

            Dim ctrlCaf As SolreTra.Tools.Garvevex.Applications.Controllers.Caf = Nothing
            Dim filePath As String = pobjControllerInfo.DownloadCAFFilename
            Using fileStream As System.IO.FileStream = File.OpenRead(filePath)
                If filePath.EndsWith(".caf", StringComparison.InvariantCultureIgnoreCase) Then
                    Using archive As ZipArchive = New ZipArchive(fileStream, ZipArchiveMode.Read)
                        ' An archive with no entries throws here. The outer Catch only logs it and
                        ' leaves the row's status unchanged.
                        Dim entry As ZipArchiveEntry = archive.Entries(0)
                        Using entryStream As Stream = entry.Open()
                            Try
                                ctrlCaf = New Caf(entryStream, p_PackageManager)
                            Catch ex As Exception
                                ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, "Error during the creation of CAF object: " & ex.Message, False)
                                ' The row is marked failed, as one whose CAF file cannot be updated, so the
                                ' next row is taken.
                                Invoke(New MethodInvoker(Sub()
                                                             p_drDeviceList.ProcessStatus = -99
                                                             p_drDeviceList.LoadActionDisplay = "NO ACTIONS"
                                                         End Sub))
                                Return
                            End Try
                        End Using
                    End Using
                Else
                    ' A parse failure on this path also reaches the outer Catch, not the inner
                    ' one, so the row is not marked -99.
                    ctrlCaf = New Caf(fileStream, p_PackageManager)
                End If
            End Using

            ' CUInt throws on a negative instance number, which the outer Catch logs.
            Dim instanceNumber As UInteger = CUInt(p_drDeviceList.InstanceNumber)
            ' Only the first CAF for an instance number is kept. A repeated number leaves the
            ' dictionary and the row's ProcessStatus unchanged. The row is one the grid shows, so it
            ' changes on the grid's thread (Mono's grid breaks when changed from another thread).
            Invoke(New MethodInvoker(Sub()
                                         If Not p_InstanceNumbersAndCafs.ContainsKey(instanceNumber) Then
                                             p_InstanceNumbersAndCafs.Add(CUInt(p_drDeviceList.InstanceNumber), ctrlCaf)
                                             p_drDeviceList.ProcessStatus = ProcessStatus.InQueue
                                             ' The row's own table is accepted before the merge,
                                             ' and the grid's table is accepted after it.
                                             p_drDeviceList.Table.AcceptChanges()
                                             MobjControllerList.Utils_DS.DeviceList.Merge(p_drDeviceList.Table)
                                             MobjControllerList.Utils_DS.DeviceList.AcceptChanges()
                                         End If
                                     End Sub))

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Continues to download actions only when multicast download is enabled and the tool is in
    ''' TransferToDevice mode. p_DeviceList is rebuilt from the grid's DeviceList.
    ''' </summary>
    Private Sub BgwBuildControllerList_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles BgwBuildControllerList.RunWorkerCompleted
        If pInitSettings.EnableMulticastDownload AndAlso p_ToolMode = EnuToolMode.TransferToDevice Then
            p_DeviceList.Clear()
            p_DeviceList.Merge(MobjControllerList.Utils_DS.DeviceList)
            p_DeviceList.AcceptChanges()
            p_IncludeFirmware = MobjControllerList.TscIncludeFirmware.SelectedIndex
            ' Transfer preference is 0 when the never-multicast button is checked, otherwise 2.
            p_TransferPreference = If(MobjControllerList.tsbNeverMulticast.Checked, 0, 2)
            GetMultiControllersDownloadActions(p_CurrentDeviceModelName)
        End If
    End Sub

    Private Sub BgwSetDHCPEnabled_DoWork(sender As Object, e As DoWorkEventArgs) Handles BgwSetDHCPEnabled.DoWork
        SetDHCPEnabled(pobjControllerInfo)
    End Sub
    ''' <summary>
    ''' Records the DHCP update on both the controller object and the row before continuing with
    ''' DownloadMultiDevices.
    ''' </summary>
    Private Sub BgwSetDHCPEnabled_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles BgwSetDHCPEnabled.RunWorkerCompleted
        Try
            pobjControllerInfo.DHCPEnabledUpdated = True
            p_drDeviceList.DHCPEnabledUpdated = True
            MobjControllerList.Utils_DS.DeviceList.AcceptChanges()

            DownloadMultiDevices("")
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

#End Region

#Region " No license handling "

    Private Sub MnuTestNoLicenseDialog_Click(sender As Object, e As EventArgs) Handles mnuTestNoLicenseDialog.Click
        Dim testFrm As New FrmNoLicense
        testFrm.ShowDialog()
    End Sub

#End Region

#Region " Get discovered device info "

    Private Sub BgwGetDiscoveredDeviceInfo_DoWork(sender As Object, e As DoWorkEventArgs) Handles BgwGetDiscoveredDeviceInfo.DoWork
        GetDiscoveredDeviceInfo()
    End Sub

    ''' <summary>
    ''' Sets RaiseListChangedEvents to True, then calls ResetBindings(False). False means values
    ''' changed but the schema did not, so the grid rereads every row once before the repaint.
    ''' </summary>
    Private Sub BgwGetDiscoveredDeviceInfo_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles BgwGetDiscoveredDeviceInfo.RunWorkerCompleted
        MobjControllerList.DeviceList_BS.RaiseListChangedEvents = True
        MobjControllerList.DeviceList_BS.ResetBindings(False)
        MobjControllerList.dgvMain.Refresh()
    End Sub

#End Region

    ''' <summary>
    ''' Clears the error marks and background colors on the user name and password boxes when
    ''' another host is chosen.
    ''' </summary>
    Private Sub CmbNxEPassthru_HostName_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbNxEPassthru_HostName.SelectedIndexChanged
        Try

            ErrorProvider.SetError(txtNxEPassthru_UserName, "")
            txtNxEPassthru_UserName.BackColor = SystemColors.Window
            ErrorProvider.SetError(txtNxEPassthru_Password, "")
            txtNxEPassthru_Password.BackColor = SystemColors.Window

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

#Region " Update instance number "

    ''' <summary>
    ''' Writes a new instance number to each selected, discovered row whose InstanceNumber differs
    ''' from Orig_InstNumber. Each write goes through p_Bus and blocks until it completes. Rows
    ''' written successfully are collected in p_UpdatedRows, keyed by ControllerNumber, for the
    ''' completion handler.
    ''' </summary>
    Private Sub BgwUpdateInstanceNumber_DoWork(sender As Object, e As DoWorkEventArgs) Handles BgwUpdateInstanceNumber.DoWork
        Try
            p_UpdatedRows.Clear()

            Dim drUtilsDevice As Utils_DS.DeviceListRow

            For Each drUtilsDevice In p_DeviceList.Rows

                With drUtilsDevice

                    If .Selected And .Discovered _
                    And .DeviceObject IsNot Nothing _
                    Then
                        Dim remoteDevice As SolreTra.Tools.Garvevex.DeviceMessaging.RemoteFieldDevice
                        remoteDevice = .DeviceObject
                        If remoteDevice IsNot Nothing Then

                            ' InStr returns a 1-based position, so a result greater than 0 means
                            ' "i." occurs in the fragment. Fragments without it are skipped.
                            If InStr(remoteDevice.DeviceFragment, "i.") > 0 Then
                                If .InstanceNumber <> .Orig_InstNumber Then

                                    Try

                                        ' Maps property &HFFFA to the new number as an
                                        ' UnsignedLong. CUInt throws on a negative value, and the
                                        ' inner Catch logs it.
                                        Dim _DataTypeValuesByPropertyIdentifier As New Dictionary(Of UInteger, MET.IDataTypeValue) From {{&HFFFA, New MET.UnsignedLong(CUInt(.InstanceNumber))}}
                                        Dim reqApp_Write As New Requests.WritePropertyMultiple(remoteDevice.DeviceObject, _DataTypeValuesByPropertyIdentifier)
                                        Dim res As Boolean = p_Bus.Submit(Of Boolean)(reqApp_Write, CancellationToken.None).GetAwaiter.GetResult

                                        If Boolean.Parse(res.ToString) Then

                                            Try
                                                ' If Add throws, for example on a ControllerNumber
                                                ' already present, the device has still been written
                                                ' but InstanceNumberUpdated stays unset.
                                                p_UpdatedRows.Add(.ControllerNumber, drUtilsDevice)
                                                .InstanceNumberUpdated = True
                                            Catch ex As Exception
                                                ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
                                            End Try

                                        End If


                                    Catch ex As Exception
                                        ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
                                    End Try
                                End If
                            End If
                        End If

                    End If

                End With


            Next

            p_DeviceList.AcceptChanges()

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

    End Sub

    ''' <summary>
    ''' When any number changed, the grid is rebuilt by a fresh discovery and the title shows
    ''' Updating. When none changed, the CAF map is cleared and info gathering starts at once. Both
    ''' paths turn on the refresh timer and the wait signal.
    ''' </summary>
    Private Sub BgwUpdateInstanceNumber_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles BgwUpdateInstanceNumber.RunWorkerCompleted

        If p_UpdatedRows.Count > 0 Then

            StartBackgroundWorker(BgwRefreshGridAfterUpdate)

            lblTitle.Text = "Transfer to Device(s) - Connected" & If(p_IsConnectedViaSABus, " (via SA Bus)", "").ToString & " - Updating..."

            tmrRefreshUI.Enabled = True
            ShowWaitSignal(True)
        Else

            tmrRefreshUI.Enabled = True
            ShowWaitSignal(True)
            p_InstanceNumbersAndCafs.Clear()
            PopulateDeviceGroup()

            GetMultiControllersInfo_Groups()

        End If

    End Sub

    ''' <summary>
    ''' Clears the discovered list first, so discovery refills it with devices under their new
    ''' instance numbers. The call blocks until discovery completes.
    ''' </summary>
    Private Sub BgwRefreshGridAfterUpdate_DoWork(sender As Object, e As DoWorkEventArgs) Handles BgwRefreshGridAfterUpdate.DoWork
        Try

            ClearDiscoveredDevicesList()
            DiscoverControllerList_Async.GetAwaiter.GetResult()

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

    End Sub


#End Region

End Class
