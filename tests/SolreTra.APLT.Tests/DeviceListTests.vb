Imports SolreTra.APLT
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The device list's jobs on the stand-in's controllers: device info, adding a device by hand,
''' the peer reference picker, and the update of a controller's instance number.
''' </summary>
<Collection("app")>
Public Class DeviceListTests
    Implements IDisposable
    Private ReadOnly f As AppFixture

    Public Sub New(fixture As AppFixture)
        f = fixture
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseDialogs(f)
    End Sub

    ''' <summary>Connects by Bluetooth (or direct Ethernet) in the given mode and discovers the stand-in's devices.</summary>
    Private Sub ConnectAndDiscover(toolMode As RadioButton, Optional directEthernet As Boolean = False)
        f.Ui(Sub()
                 toolMode.Checked = True
                 f.Main.rabBluetooth.Checked = True
                 If directEthernet Then f.Main.rabDirectEthernet.Checked = True : f.Main.cmbDirectEthernet_NetworkInterface.SelectedItem = "127.0.0.1" : f.Main.txtDirectEthernet_UDPPort.Text = "47808"
                 f.Main.btnNext.PerformClick()
             End Sub)
        Assert.True(f.WaitFor(Function() ModMain.p_ConnectionStatus = 1 AndAlso f.Main.lblTitle.Text.EndsWith("Connected"), 60), f.Ui(Function() ModMain.p_ConnectionStatus & "|" & f.Main.ssStatusLabel.Text))
        f.Ui(Sub() f.DeviceList.btnDiscovery.PerformClick())
        Assert.True(f.WaitFor(Function() f.DeviceList.btnDiscovery.Enabled AndAlso f.DeviceList.Utils_DS.DeviceList.Rows.Count >= If(directEthernet, 1, 2), 180))
    End Sub

    ''' <summary>The grid row of the device with the MAC address (call on the UI thread).</summary>
    Private Function GridRow(mac As Integer) As DataGridViewRow
        Return f.DeviceList.dgvMain.Rows.Cast(Of DataGridViewRow).First(Function(r) CInt(CType(r.DataBoundItem, Data.DataRowView)("MACAddress")) = mac)
    End Function

    ''' <summary>The user clicks a cell of the grid row of the device with the MAC address.</summary>
    Private Sub SelectRow(mac As Integer)
        f.Ui(Sub()
                 f.DeviceList.dgvMain.ClearSelection()
                 f.DeviceList.dgvMain.CurrentCell = GridRow(mac).Cells(f.DeviceList.dgvMain_DeviceName.Index)
             End Sub)
    End Sub

    ''' <summary>The user selects the device's row and asks for its device info, read from the controller.</summary>
    Private Function OpenDeviceInfo(mac As Integer) As FrmDeviceInfo
        SelectRow(mac)
        f.Ui(Sub() f.DeviceList.btnGetDeviceInfo.PerformClick())
        Return WaitForm(Of FrmDeviceInfo)(f)
    End Function

    ''' <summary>The user adds a device by hand (the list's Add): its name and device address, then OK.</summary>
    Private Function AddDevice(name As String, address As String) As FrmAddDevice
        Post(f, Sub() f.DeviceList.tsbAdd.PerformClick())
        Dim add = WaitForm(Of FrmAddDevice)(f)
        f.Ui(Sub()
                 add.txtDeviceName.Text = name
                 add.txtMACAddress.Text = address
                 add.btnOK.PerformClick()
             End Sub)
        Return add
    End Function

    <Fact>
    Public Sub ShowsTheDeviceInfoReadFromTheController()
        ConnectAndDiscover(f.Main.RabMode_TransferToDevice)
        Try
            Dim info = OpenDeviceInfo(4)
            ' The firmware version comes only from the controller (discovery does not give it).
            Assert.Equal("AHU-1|MS-FEC1610-0|1004|10.1.0.2000", f.Ui(Function() info.txtDeviceName.Text & "|" & info.txtModelName.Text & "|" & info.txtInstanceNumber.Text & "|" & info.txtMainCodeVersion.Text))
            ' OK takes the shown values (the device address as read from the row) back into the row.
            f.Ui(Sub() info.btnOK.PerformClick())
            Assert.True(f.WaitFor(Function() info.IsDisposed, 30))
            Assert.Equal("AHU-1", f.Ui(Function() f.DeviceList.Utils_DS.DeviceList.Select("MACAddress = 4")(0)("DeviceName").ToString))
        Finally
            CloseDialogs(f)
            f.BackToStart()
        End Try
    End Sub

    <Fact>
    Public Sub ShowsTheNetworkSettingsOfAnIPController()
        ConnectAndDiscover(f.Main.RabMode_TransferToDevice, True)
        Try
            Dim info = OpenDeviceInfo(20)
            ' The reply's IP layout: controller number, address, mask, and the router nested in a list.
            Assert.Equal("2020|127.0.0.20|255.0.0.0|127.0.0.1", f.Ui(Function() info.txtControllerNumber.Text & "|" & info.txtIPAddress.Text & "|" & info.txtIPMask.Text & "|" & info.txtIPRouter.Text))
        Finally
            CloseDialogs(f)
            f.BackToStart()
        End Try
    End Sub

    <Fact>
    Public Sub PicksAPeerReferenceForAStructColumn()
        ConnectAndDiscover(f.Main.RabMode_ReadWriteAttr)
        ' A view whose one column is the peer reference (a STRUCT, property 748), next after the views there are.
        Dim index As Integer = f.Ui(Function() pRefData_DS.tView.Rows.Count)
        Try
            f.Ui(Sub()
                     pRefData_DS.tView.AddtViewRow(index + 1, "Peers", True, index + 1)
                     pRefData_DS.tViewColumn.AddtViewColumnRow(100, index + 1, "Peer", "", "", 748, 0, "STRUCT", "", "", 255, "", 1, 8, 4194303, 0, "", "", "", 0)
                     f.DeviceList.LoadViewCombo(True)
                     f.DeviceList.TscViewCombo.SelectedIndex = index
                 End Sub)
            Dim column As Integer = f.Ui(Function() f.DeviceList.dgvMain.Columns("_dgv_v" & (index + 1) & "_c100").Index)
            Dim row As Integer = f.Ui(Function() GridRow(7).Index)
            ' The user double-clicks the cell.
            Post(f, Sub() GetType(DataGridView).GetMethod("OnCellMouseDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f.DeviceList.dgvMain,
                     New Object() {New DataGridViewCellMouseEventArgs(column, row, 1, 1, New MouseEventArgs(MouseButtons.Left, 2, 1, 1, 0))}))
            Dim peer = WaitForm(Of FrmPeerReference)(f)
            f.Ui(Sub()
                     peer.TxtDevInstanceNumber.Text = "1004"
                     peer.CmbObjectIdentifier.Text = "AV"
                     peer.TxtObjectIdentifierInstance.Text = "3"
                     peer.btnOK.PerformClick()
                 End Sub)
            Assert.True(f.WaitFor(Function() f.DeviceList.dgvMain.Rows(row).Cells(column).Value.ToString = "Device:1004|AV:3", 30), f.Ui(Function() f.DeviceList.dgvMain.Rows(row).Cells(column).Value.ToString))
        Finally
            CloseDialogs(f)
            f.Ui(Sub()
                     pRefData_DS.tViewColumn.FindByID(100)?.Delete()
                     pRefData_DS.tView.FindByID(index + 1)?.Delete()
                     pRefData_DS.AcceptChanges()
                     f.DeviceList.LoadViewCombo(True)
                 End Sub)
            f.BackToStart()
        End Try
    End Sub

    <Fact>
    Public Sub WritesANewInstanceNumberThatTheNextDiscoveryShows()
        ConnectAndDiscover(f.Main.RabMode_ReadWriteAttr)
        Try
            ' The user types the new instance number into the row; the row is queued as a licensed plan leaves it.
            Dim row As Utils_DS.DeviceListRow = f.Ui(Function()
                                                         f.DeviceList.TscViewCombo.SelectedIndex = 0
                                                         Dim r As Utils_DS.DeviceListRow = f.DeviceList.Utils_DS.DeviceList.Select("MACAddress = 4")(0)
                                                         r.Selected = True
                                                         r.ProcessStatus = CInt(ProcessStatus.InQueue)
                                                         r.InstanceNumber = 1104
                                                         Return r
                                                     End Function)
            f.Ui(Sub() GetType(Button).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f.Main.btnWriteAttribute, New Object() {EventArgs.Empty}))
            Assert.True(f.WaitFor(Function() f.Main.ssStatusLabel.Text = "Writing Process Completed", 60), f.Ui(Function() f.Main.ssStatusLabel.Text & "|" & row.Status))
            Assert.Equal("Done|1104", f.Ui(Function() row.Status & "|" & row.Orig_InstNumber))
            ' Back to the device list (the write leaves step 2), a new discovery refreshes the grid from the controllers.
            f.Ui(Sub() f.Main.btnPrevious.PerformClick())
            Assert.True(f.WaitFor(Function() f.Main.m_CurrentStep = 1 AndAlso f.DeviceList.btnDiscovery.Enabled, 60))
            f.Ui(Sub() f.DeviceList.btnDiscovery.PerformClick())
            Assert.True(f.WaitFor(Function() f.DeviceList.btnDiscovery.Enabled AndAlso f.DeviceList.Utils_DS.DeviceList.Select("MACAddress = 4").FirstOrDefault() IsNot row, 60), f.Ui(Function() f.Main.ssStatusLabel.Text))
            Assert.Equal("1104", f.Ui(Function() f.DeviceList.Utils_DS.DeviceList.Select("MACAddress = 4")(0)("InstanceNumber").ToString))
        Finally
            f.BackToStart()
        End Try
    End Sub

    <Fact>
    Public Sub AddsADeviceByHand()
        ConnectAndDiscover(f.Main.RabMode_TransferToDevice)
        Try
            AddDevice("VAV-9", "9")
            Assert.True(f.WaitFor(Function() f.DeviceList.Utils_DS.DeviceList.Select("DeviceName = 'VAV-9'").Length = 1, 30))
            Assert.Equal("9|1008|False", f.Ui(Function()
                                                   Dim r = f.DeviceList.Utils_DS.DeviceList.Select("DeviceName = 'VAV-9'")(0)
                                                   Return r("MACAddress").ToString & "|" & r("InstanceNumber").ToString & "|" & r("Discovered").ToString
                                               End Function))
        Finally
            CloseDialogs(f)
            f.BackToStart()
        End Try
    End Sub

    <Fact>
    Public Sub RefusesAnInstanceNumberThatAnotherDeviceHasInTheDeviceInfo()
        ConnectAndDiscover(f.Main.RabMode_TransferToDevice)
        Try
            Dim info = OpenDeviceInfo(4)
            ' VAV-7 (MAC 7) has 1007; the device's own row still holds 1004 while the dialog is open.
            f.Ui(Sub()
                     info.txtInstanceNumber.Text = "1007"
                     info.btnOK.PerformClick()
                 End Sub)
            Assert.Equal("True|This value MUST BE UNIQUE!", f.Ui(Function() info.Visible & "|" & info.ErrorProvider.GetError(info.txtInstanceNumber)))
        Finally
            CloseDialogs(f)
            f.BackToStart()
        End Try
    End Sub

    <Fact>
    Public Sub KeepsTheAddDeviceDialogOpenOnADeviceAddressAbove255()
        ConnectAndDiscover(f.Main.RabMode_TransferToDevice)
        Try
            Dim add = AddDevice("VAV-300", "300")
            Assert.True(f.Ui(Function() add.Visible), "OK closed the dialog")
            Assert.Empty(f.Ui(Function() f.DeviceList.Utils_DS.DeviceList.Select("DeviceName = 'VAV-300'")))
        Finally
            CloseDialogs(f)
            f.BackToStart()
        End Try
    End Sub

    <Fact>
    Public Sub ShowsTheDeviceInfoAfterAForceDownloadTick()
        ConnectAndDiscover(f.Main.RabMode_TransferToDevice)
        Try
            SelectRow(4)
            ' The user ticks the row's force main download box, then asks for the device info.
            f.Ui(Sub()
                     Dim grid = f.DeviceList.dgvMain
                     Dim cell = grid.CurrentRow.Cells(f.DeviceList.dgvMain_ForceMainDownload.Index)
                     grid.CurrentCell = cell
                     GetType(DataGridView).GetMethod("OnCellContentClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, New Object() {New DataGridViewCellEventArgs(cell.ColumnIndex, cell.RowIndex)})
                 End Sub)
            Dim info = OpenDeviceInfo(4)
            Assert.Equal("AHU-1", f.Ui(Function() info.txtDeviceName.Text))
            Assert.Single(f.Ui(Function() f.DeviceList.Utils_DS.DeviceList.Select("MACAddress = 4")))
        Finally
            CloseDialogs(f)
            f.BackToStart()
        End Try
    End Sub

    <Fact>
    Public Sub RefusesAnInstanceNumberAboveTheBACnetLimitInTheGrid()
        ConnectAndDiscover(f.Main.RabMode_TransferToDevice)
        Dim row As Utils_DS.DeviceListRow = Nothing
        Try
            ' The user ticks the row and types 4194304, one above the largest BACnet instance, then validates.
            row = f.Ui(Function()
                           f.DeviceList.TscViewCombo.SelectedIndex = 0
                           Dim r As Utils_DS.DeviceListRow = f.DeviceList.Utils_DS.DeviceList.Select("MACAddress = 4")(0)
                           r.Selected = True
                           r.InstanceNumber = 4194304
                           Return r
                       End Function)
            f.Ui(Sub() f.DeviceList.btnValidate.PerformClick())
            Assert.True(f.WaitFor(Function() f.DeviceList.btnValidate.Enabled, 30))
            Assert.Equal("This value MUST BE >0 AND <=4194303!", f.Ui(Function() GridRow(4).Cells(f.DeviceList.dgvMain_InstanceNumber.Index).ErrorText))
        Finally
            If row IsNot Nothing Then f.Ui(Sub()
                                               row.InstanceNumber = 1004
                                               row.Selected = False
                                           End Sub)
            f.BackToStart()
        End Try
    End Sub
End Class
