Imports SolreTra.APLT
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The download, classic and multicast, run as a user runs it against the stand-ins: a classic
''' plan ends each row at its licence check (the licence server's stand-in refuses).
''' </summary>
<Collection("app")>
Public Class DownloadTests
    Private ReadOnly f As AppFixture
    Private ReadOnly caf As String = IO.Path.Combine(IO.Path.GetTempPath(), "VAV-7-" & Guid.NewGuid().ToString("N") & ".caf")

    Public Sub New(fixture As AppFixture)
        f = fixture
    End Sub

    ''' <summary>Connects in Transfer to Device mode, discovers, selects the row of the MAC and goes on to the plan.</summary>
    Private Function PlanRow(connectionType As RadioButton, mac As Integer) As Func(Of String)
        f.Ui(Sub()
                 f.Main.RabMode_TransferToDevice.Checked = True
                 connectionType.Checked = True
                 f.Main.btnNext.PerformClick()
             End Sub)
        Assert.True(f.WaitFor(Function() f.Main.lblTitle.Text.EndsWith("Connected"), 60), f.Ui(Function() ModMain.p_ConnectionStatus & "|" & f.Main.ssStatusLabel.Text))
        f.Ui(Sub() f.DeviceList.btnDiscovery.PerformClick())
        Assert.True(f.WaitFor(Function() f.DeviceList.btnDiscovery.Enabled AndAlso f.DeviceList.Utils_DS.DeviceList.Rows.Count >= 2, 180), f.Ui(Function() f.Main.ssStatusLabel.Text))
        f.Ui(Sub()
                 Dim row = f.DeviceList.Utils_DS.DeviceList.Select("MACAddress = " & mac)(0)
                 row("Selected") = True
                 row("CAFfilename") = WriteCaf(caf)
                 row("SystemName") = "VAV System"
                 f.DeviceList.Utils_DS.DeviceList.AcceptChanges()
                 f.Main.btnNext.Enabled = True
                 f.Main.btnNext.PerformClick()
             End Sub)
        Return Function() f.Ui(Function()
                                   Dim r = f.DeviceList.Utils_DS.DeviceList.Select("MACAddress = " & mac)(0)
                                   Return r("ProcessStatus").ToString & "|" & r("Status").ToString & "|" & r("LoadActionDisplay").ToString & "|" & ModMain.p_ProcessStep & "|" & f.Main.ssStatusLabel.Text
                               End Function)
    End Function

    ''' <summary>The application file (CAF) the user picks for the row: VAV-7 at ACS 3 (the controller runs ACS 2).</summary>
    Private Shared Function WriteCaf(file As String) As String
        Using zip As New IO.Compression.ZipArchive(IO.File.Create(file), IO.Compression.ZipArchiveMode.Create)
            Using writer As New IO.StreamWriter(zip.CreateEntry("VAV-7.caf.xml").Open())
                writer.Write("<objects xmlns='http://solretra.com/GarvevexIII/2002/3/Core'><object ref='8-1' classid='8' objectid='1007'><property id='75'><data><BACoid id='8'>1007</BACoid></data></property>" &
                             "<property id='3059'><data><string>MS-VMA1610-0</string></data></property><property id='3058'><data><unsignedByte>2</unsignedByte></data></property>" &
                             "<property id='3029'><data><unsignedByte>3</unsignedByte></data></property></object>" &
                             "<object ref='8-1/307_1' classid='307' objectid='1'/><object ref='8-1/575_1' classid='575' objectid='1'/></objects>")
            End Using
        End Using
        Return file
    End Function

    <Fact>
    Public Sub DownloadPlanStopsAtTheLicenceCheckOfEachRow()
        Try
            Dim rowState = PlanRow(f.Main.rabBluetooth, 7)
            Assert.True(f.WaitFor(Function() ModMain.p_ProcessStep = 6, 120), rowState())
            Assert.StartsWith("-99|", rowState())
            Assert.Contains("|INVALID LICENSE|", rowState())
        Finally
            f.BackToStart()
            IO.File.Delete(caf)
        End Try
    End Sub

    ''' <summary>
    ''' Multicast (the setting on): the connection goes through the command engine adapter (its
    ''' stand-in off Windows), discovery through the bus, and the disconnect resets the adapter.
    ''' </summary>
    <Fact>
    Public Sub MulticastConnectsDiscoversAndDisconnects()
        pInitSettings.EnableMulticastDownload = True
        Try
            f.Ui(Sub()
                     f.Main.RabMode_TransferToDevice.Checked = True
                     f.Main.rabDirectEthernet.Checked = True
                     f.Main.btnNext.PerformClick()
                 End Sub)
            Assert.True(f.WaitFor(Function() f.Main.lblTitle.Text.EndsWith("Connected"), 60), f.Ui(Function() f.Main.ssStatusLabel.Text))
            Assert.NotNull(ModMulticast.p_Bus)
            f.Ui(Sub() f.DeviceList.btnDiscovery.PerformClick())
            Assert.True(f.WaitFor(Function() f.DeviceList.btnDiscovery.Enabled AndAlso f.DeviceList.Utils_DS.DeviceList.Select("MACAddress = 7").Length = 1, 120), f.Ui(Function() f.Main.ssStatusLabel.Text))
        Finally
            f.BackToStart()
            pInitSettings.EnableMulticastDownload = False
        End Try
        Assert.Null(ModMulticast.p_CommandEngineAdapter)
    End Sub
End Class
