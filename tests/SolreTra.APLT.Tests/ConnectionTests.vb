Imports System.IO
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports ControllerStandIn
Imports SolreTra.APLT
Imports Xunit

''' <summary>
''' The connection types of step 0 against the stand-ins (all on 127.0.0.1): direct Ethernet, a
''' BACnet router, NxE pass-through after its login; and the host list editor of the NxE page.
''' </summary>
<Collection("app")>
Public Class ConnectionTests
    Private ReadOnly f As AppFixture

    Public Sub New(fixture As AppFixture)
        f = fixture
    End Sub

    ''' <summary>Next on step 0 connects; the device list's Discovery then lists the stand-in's devices.</summary>
    Private Sub ConnectDiscoverAndStepBack(connectionType As RadioButton, setUp As Action)
        f.Ui(Sub()
                 f.Main.RabMode_ReadWriteAttr.Checked = True
                 connectionType.Checked = True
                 setUp()
                 f.Main.btnNext.PerformClick()
             End Sub)
        Try
            Assert.True(f.WaitFor(Function() ModMain.p_ConnectionStatus = 1 AndAlso f.Main.lblTitle.Text.EndsWith("Connected"), 60), f.Ui(Function() ModMain.p_ConnectionStatus & "|" & f.Main.ssStatusLabel.Text))
            f.Ui(Sub() f.DeviceList.btnDiscovery.PerformClick())
            Assert.True(f.WaitFor(Function() f.DeviceList.btnDiscovery.Enabled AndAlso f.DeviceList.Utils_DS.DeviceList.Rows.Count >= 1, 180), f.Ui(Function() f.Main.ssStatusLabel.Text & "|" & ModMain.pallDiscoveredDevices.Count))
        Finally
            CloseDialogs(f)
            If f.WaitFor(Function() f.Main.btnPrevious.Enabled, 30) Then f.Ui(Sub() f.Main.btnPrevious.PerformClick())
            Assert.True(f.WaitFor(Function() f.Main.ntabMain.SelectedTab Is f.Main.tpgStep0 AndAlso ModMain.p_ConnectionStatus = 0 AndAlso f.Main.btnNext.Enabled, 30))
        End Try
    End Sub

    <Fact>
    Public Sub ConnectsByDirectEthernetDiscoversAndDisconnects()
        ConnectDiscoverAndStepBack(f.Main.rabDirectEthernet, Sub()
                                                                 f.Main.cmbDirectEthernet_NetworkInterface.SelectedItem = "127.0.0.1"
                                                                 f.Main.txtDirectEthernet_UDPPort.Text = "47808"
                                                             End Sub)
        Assert.Equal("FEC-IP-20", f.Ui(Function() f.DeviceList.Utils_DS.DeviceList.Select("InstanceNumber = 2020")(0)("DeviceName").ToString))
    End Sub

    ''' <summary>The BACnet router page set to the stand-in: 127.0.0.1, port 47808, network 1 (its trunk 1).</summary>
    Friend Shared Sub SetStandInRouter(f As AppFixture)
        f.Main.cmbBACnetRouter_NetworkInterface.SelectedItem = "127.0.0.1"
        f.Main.txtBACnetRouter_AddressByte1.Text = "127"
        f.Main.txtBACnetRouter_AddressByte2.Text = "0"
        f.Main.txtBACnetRouter_AddressByte3.Text = "0"
        f.Main.txtBACnetRouter_AddressByte4.Text = "1"
        f.Main.txtBACnetRouter_UDPPort.Text = "47808"
        f.Main.txtBACnetRouter_NetworkNumber.Text = "1"
    End Sub

    <Fact>
    Public Sub ConnectsThroughABACnetRouterDiscoversAndDisconnects()
        ConnectDiscoverAndStepBack(f.Main.rabBACnetRouter, Sub() SetStandInRouter(f))
        Assert.Equal("AHU-1", f.Ui(Function() f.DeviceList.Utils_DS.DeviceList.Select("MACAddress = 4")(0)("DeviceName").ToString))
    End Sub

    ''' <summary>Changes the host list in its editor (the NxE page's lookup button), then saves it (OK).</summary>
    Private Sub EditHosts(change As Action(Of RefData_DS.tHostDataTable))
        Post(f, Sub() f.Main.btnNxEPassthru_HostName_Lookup.PerformClick())
        Dim editor As FrmHostDefinition = WaitForm(Of FrmHostDefinition)(f)
        ' The grid's rows, as the user fills them (Mono's grid takes no typing from here).
        f.Ui(Sub()
                 change(editor.RefData_DS.tHost)
                 editor.btnOK.PerformClick()
             End Sub)
        ' Until its ShowDialog has returned (Modal), the next click on the lookup button would meet the
        ' editor still modal, and ShowDialog would throw instead of opening it.
        Assert.True(f.WaitFor(Function() Not editor.Visible AndAlso Not editor.Modal, 30))
    End Sub

    Private Sub AddHost(description As String, port As Integer)
        EditHosts(Sub(hosts)
                      Dim row As RefData_DS.tHostRow = hosts.NewtHostRow()
                      row.Description = description
                      row.Name_IPAddress = "127.0.0.1"
                      row.Port = port
                      row.IsHTTP = True
                      hosts.AddtHostRow(row)
                  End Sub)
    End Sub

    Private Sub RemoveHost(description As String)
        EditHosts(Sub(hosts)
                      For Each row As RefData_DS.tHostRow In hosts.Select("Description = '" & description & "'")
                          row.Delete()
                      Next
                  End Sub)
    End Sub

    <Fact>
    Public Sub HostListEditorAddsAHostToTheLoginListAndRefData()
        Dim description As String = "Host " & Guid.NewGuid().ToString("N").Substring(0, 6)
        f.Ui(Sub() f.Main.rabNxEPassthru.Checked = True)
        Try
            AddHost(description, 8081)
            Assert.True(f.Ui(Function() HostIndex(description) >= 0))
            Assert.Contains("<Description>" & description & "</Description>", File.ReadAllText(ModMain.pRefData_Filename))
            RemoveHost(description)
            Assert.True(f.Ui(Function() HostIndex(description) < 0))
        Finally
            CloseDialogs(f)
            f.Ui(Sub() f.Main.rabBluetooth.Checked = True)
        End Try
    End Sub

    ''' <summary>The index of the host in the login's host combo (-1: not listed).</summary>
    Private Function HostIndex(description As String) As Integer
        Dim hosts As List(Of DataRowView) = f.Main.cmbNxEPassthru_HostName.Items.Cast(Of DataRowView)().ToList()
        Return hosts.FindIndex(Function(r) r("Description").ToString = description)
    End Function

    ''' <summary>Logs in to the listed host, as the stand-in's operator unless a user is given (the Login button).</summary>
    Private Sub LogIn(description As String, Optional user As String = "operator", Optional password As String = "Stand-in#1")
        f.Ui(Sub()
                 f.Main.cmbNxEPassthru_HostName.SelectedIndex = HostIndex(description)
                 f.Main.txtNxEPassthru_UserName.Text = user
                 f.Main.txtNxEPassthru_Password.Text = password
                 f.Main.btnNxEPassthru_Login.PerformClick()
             End Sub)
    End Sub

    ''' <summary>
    ''' The NxE page with a listed host: a controller stand-in serving the installed devices table (after the change, if given).
    ''' The steps get the host's description; the host is removed again after them.
    ''' </summary>
    Private Sub WithNxEStandIn(steps As Action(Of String), Optional change As Action(Of XElement) = Nothing)
        Dim table As XElement = XElement.Load(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "SolreTra", "APLT", "ProgramData", "DataAccess", "devices.xml"))
        If change IsNot Nothing Then change(table)
        Using server As New ControllerServer(DeviceTable.Load(table), 0)
            Dim description As String = "NxE stand-in " & server.Port
            f.Ui(Sub() f.Main.rabNxEPassthru.Checked = True)
            AddHost(description, server.Port)
            Try
                steps(description)
            Finally
                CloseDialogs(f)
                RemoveHost(description)
                f.Ui(Sub() f.Main.rabBluetooth.Checked = True)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub LoginToAHostWhereNothingListensNamesTheFailure()
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
        Dim description As String = "Nothing on " & port
        f.Ui(Sub() f.Main.rabNxEPassthru.Checked = True)
        AddHost(description, port)
        Try
            LogIn(description)
            Dim message As String = "The NxE pass-through connection failed (host, login or supervisory device)"
            Assert.True(f.WaitFor(Function() f.Main.ErrorProvider.GetError(f.Main.txtNxEPassthru_UserName) = message, 60), f.Ui(Function() f.Main.ErrorProvider.GetError(f.Main.txtNxEPassthru_UserName)))
        Finally
            CloseDialogs(f)
            RemoveHost(description)
            f.Ui(Sub() f.Main.rabBluetooth.Checked = True)
        End Try
    End Sub

    <Fact>
    Public Sub LogsInToNxEConnectsThroughTheTrunkAndDiscovers()
        WithNxEStandIn(Sub(description)
                           LogIn(description)
                           ' The supervisory devices of the login, then the trunks of the first one.
                           Assert.True(f.WaitFor(Function() f.Main.cmbNxEPassthru_Trunk.Items.Count > 0 AndAlso f.Main.btnNxEPassthru_Login.Enabled, 60), f.Ui(Function() HostIndex(description) & "|" & ModMain.p_Host & ":" & ModMain.p_Port & "|" & f.Main.cmbNxEPassthru_SupervDevice.Items.Count & "|" & ModMain.p_GetSupervisoryDeviceListStatus & "|" & f.Main.ErrorProvider.GetError(f.Main.txtNxEPassthru_UserName)))
                           Assert.Equal("SITE:NAE1", ModMain.p_SupervDeviceReference)
                           Assert.Equal("FC Bus 1", f.Ui(Function() CType(f.Main.cmbNxEPassthru_Trunk.SelectedItem, ClsTrunkInfo).TrunkName))
                           ConnectDiscoverAndStepBack(f.Main.rabNxEPassthru, Sub()
                                                                             End Sub)
                           Assert.Equal("AHU-1", f.Ui(Function() f.DeviceList.Utils_DS.DeviceList.Select("MACAddress = 4")(0)("DeviceName").ToString))
                       End Sub)
    End Sub

    ''' <summary>A login whose supervisor lists no supervisory device, or that is refused, ends the busy state: the login and the connection types take input again.</summary>
    <Theory>
    <InlineData("Stand-in#1")>
    <InlineData("wrong")>
    Public Sub LoginWithNoSupervisoryDeviceEndsTheBusyState(password As String)
        WithNxEStandIn(Sub(description)
                           LogIn(description, password:=password)
                           Assert.True(f.WaitFor(Function() Not f.Main.bgwGetSupervisoryList.IsBusy, 60))
                           Assert.True(f.Ui(Function() f.Main.cmbNxEPassthru_SupervDevice.Items.Count = 0 AndAlso f.Main.btnNxEPassthru_Login.Enabled AndAlso f.Main.panLeftPanel.Enabled AndAlso f.Main.Cursor Is Cursors.Default))
                       End Sub,
                       Sub(table) table.Elements("object").Remove())
    End Sub

    ''' <summary>A user name and password with markup characters (an ampersand, an angle bracket) log in as typed.</summary>
    <Fact>
    Public Sub LogsInToNxEWithMarkupCharactersInTheUserNameAndPassword()
        WithNxEStandIn(Sub(description)
                           LogIn(description, "O&M <1>", "Stand-in&<2>")
                           Assert.True(f.WaitFor(Function() f.Main.cmbNxEPassthru_SupervDevice.Items.Count > 0 AndAlso f.Main.btnNxEPassthru_Login.Enabled, 60), f.Ui(Function() ModMain.p_GetSupervisoryDeviceListStatus & "|" & f.Main.ErrorProvider.GetError(f.Main.txtNxEPassthru_UserName)))
                       End Sub,
                       Sub(table) table.AddFirst(New XElement("user", New XAttribute("name", "O&M <1>"), New XAttribute("id", "8"), New XAttribute("password", "Stand-in&<2>"))))
    End Sub
End Class
