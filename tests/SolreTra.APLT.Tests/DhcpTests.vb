Imports SolreTra.APLT
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The classic transfer to device writes a BACnet/IP controller's changed DHCP and address
''' settings to it before its download. The plan stops at its licence check (the licence server
''' refuses here): the test begins behind it, with the row in queue as a licensed plan leaves it.
''' </summary>
<Collection("app")>
Public Class DhcpTests
    Private ReadOnly f As AppFixture
    Private ReadOnly caf As String = IO.Path.Combine(IO.Path.GetTempPath(), "FEC-IP-20-" & Guid.NewGuid().ToString("N") & ".caf")

    Public Sub New(fixture As AppFixture)
        f = fixture
    End Sub

    ''' <summary>Discovers the stand-in's devices and returns the new row of the IP controller.</summary>
    Private Function Discover(Optional before As Utils_DS.DeviceListRow = Nothing) As Utils_DS.DeviceListRow
        f.Ui(Sub() f.DeviceList.btnDiscovery.PerformClick())
        Dim found = Function() f.DeviceList.Utils_DS.DeviceList.Select("InstanceNumber = 2020").FirstOrDefault()
        Assert.True(f.WaitFor(Function() f.DeviceList.btnDiscovery.Enabled AndAlso found() IsNot Nothing AndAlso found() IsNot before, 180), f.Ui(Function() f.Main.ssStatusLabel.Text))
        Return f.Ui(Function() CType(found(), Utils_DS.DeviceListRow))
    End Function

    ''' <summary>
    ''' Connects by direct Ethernet and discovers; the user picks the application file for the IP controller's row, names the
    ''' computer, turns DHCP off and types the static address in the grid, then goes on to the download step.
    ''' </summary>
    Private Function ConnectAndSetAStaticAddress(cafFile As String) As Utils_DS.DeviceListRow
        f.Ui(Sub()
                 f.Main.RabMode_TransferToDevice.Checked = True
                 f.Main.rabDirectEthernet.Checked = True
                 f.Main.cmbDirectEthernet_NetworkInterface.SelectedItem = "127.0.0.1"
                 f.Main.txtDirectEthernet_UDPPort.Text = "47808"
                 f.Main.btnNext.PerformClick()
             End Sub)
        Assert.True(f.WaitFor(Function() ModMain.p_ConnectionStatus = 1 AndAlso f.Main.lblTitle.Text.EndsWith("Connected"), 60), f.Ui(Function() f.Main.ssStatusLabel.Text))
        Dim row = Discover()
        f.Ui(Sub()
                 row.Selected = True
                 row.CAFfilename = cafFile
                 row.SystemName = "IP System"
                 row.ComputerName = "FECIP20"
                 row.DHCPEnabled = False
                 row.IPAddress = "127.0.0.21"
                 f.DeviceList.Utils_DS.DeviceList.AcceptChanges()
                 f.Main.btnNext.Enabled = True
                 f.Main.btnNext.PerformClick()
             End Sub)
        Assert.True(f.WaitFor(Function() ModMain.p_ProcessStep = 6, 120))
        Return row
    End Function

    ''' <summary>The licence stand-in refuses; a licensed plan leaves the row in queue with its application to load, and the Download click starts it.</summary>
    Private Sub Download(row As Utils_DS.DeviceListRow)
        f.Ui(Sub()
                 Dim plan As New ClsControllerInfo()
                 plan.InserUpdateLoadOperationDT(2, "", "Not Started", ModMain.EnuOperationType.DownloadApplication, True)
                 plan.UpdateLoadActionString()
                 row.LoadActionString = plan.LoadActionString
                 row.TransferType = EnuTransferAPLAndGPL.Download
                 row.ProcessStatus = CInt(ProcessStatus.InQueue)
                 GetType(Button).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f.Main.BtnDownload, New Object() {EventArgs.Empty})
             End Sub)
    End Sub

    <Fact>
    Public Sub WritesTheTurnedOffDhcpBeforeTheDownload()
        Dim attempts As UShort = pInitSettings.MaxNumberOfAttempts
        pInitSettings.MaxNumberOfAttempts = 1
        Try
            Dim row = ConnectAndSetAStaticAddress(WriteCaf(caf))
            Download(row)
            Assert.True(f.WaitFor(Function() row.DHCPEnabledUpdated AndAlso row.ProcessStatus <> CInt(ProcessStatus.InQueue), 60), f.Ui(Function() row.ProcessStatus & "|" & row.Status & "|" & f.Main.ssStatusLabel.Text))
            ' Back to the device list one step at a time (step 2 reads the controllers again): the next discovery shows what the controller holds.
            For i As Integer = 1 To 2
                Assert.True(f.WaitFor(Function() f.Main.btnPrevious.Enabled, 120), f.Ui(Function() f.Main.ssStatusLabel.Text))
                f.Ui(Sub() f.Main.btnPrevious.PerformClick())
            Next
            Assert.True(f.WaitFor(Function() f.Main.m_CurrentStep = 1 AndAlso f.DeviceList.btnDiscovery.Enabled, 60), f.Ui(Function() f.Main.m_CurrentStep.ToString))
            row = Discover(row)
            Assert.Equal("False|127.0.0.21", f.Ui(Function() row.DHCPEnabled & "|" & row.IPAddress))
        Finally
            f.BackToStart()
            pInitSettings.MaxNumberOfAttempts = attempts
            IO.File.Delete(caf)
        End Try
    End Sub

    ''' <summary>The application file (CAF) the user picks for the row; with an address, its device object already holds that static IP address.</summary>
    Private Shared Function WriteCaf(file As String, Optional address As String = Nothing) As String
        Using zip As New IO.Compression.ZipArchive(IO.File.Create(file), IO.Compression.ZipArchiveMode.Create)
            Using writer As New IO.StreamWriter(zip.CreateEntry("FEC-IP-20.caf.xml").Open())
                writer.Write("<objects xmlns='http://solretra.com/GarvevexIII/2002/3/Core'><object ref='8-1' classid='8' objectid='2020'><property id='75'><data><BACoid id='8'>2020</BACoid></data></property>" &
                             "<property id='3059'><data><string>MS-FEC1610-0</string></data></property>" &
                             If(address Is Nothing, "", "<property id='1135'><data><array><unsignedByte>" & address.Replace(".", "</unsignedByte><unsignedByte>") & "</unsignedByte></array></data></property>") &
                             "</object><object ref='8-1/575_1' classid='575' objectid='1'/></objects>")
            End Using
        End Using
        Return file
    End Function

    ''' <summary>
    ''' An application file whose device object already holds an IP address, which the program does not
    ''' rewrite in place: the download makes no file for the controller with that old address.
    ''' </summary>
    <Fact>
    Public Sub RefusesTheApplicationWhoseAddressCannotBeWritten()
        Dim attempts As UShort = pInitSettings.MaxNumberOfAttempts
        pInitSettings.MaxNumberOfAttempts = 1
        Try
            Dim row = ConnectAndSetAStaticAddress(WriteCaf(caf, "127.0.0.99"))
            ' The download's click writes the file it sends to the controller.
            Download(row)
            Dim sent As String = f.Ui(Function() pGlobalInfo.CurrentUsersAppPath & "\Temp\Download\IPController_" & row.ControllerNumber & ".caf")
            Assert.False(IO.File.Exists(sent), "The file sent to the controller keeps the old address")
        Finally
            f.BackToStart()
            pInitSettings.MaxNumberOfAttempts = attempts
            IO.File.Delete(caf)
        End Try
    End Sub
End Class
