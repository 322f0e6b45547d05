Imports SolreTra.APLT
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The jobs of the main window, run as a user runs them, against the data layer's controller
''' stand-in (devices.xml of the shipped ProgramData).
''' </summary>
<Collection("app")>
Public Class MainWindowTests
    ''' <summary>
    ''' Every test class in the "app" collection is handed this same fixture by xUnit, so a test
    ''' that leaves the program connected or off step 0 changes what the next test sees.
    ''' </summary>
    Private ReadOnly f As AppFixture

    Public Sub New(fixture As AppFixture)
        f = fixture
    End Sub

    <Fact>
    Public Sub StartsAtStepZeroWithTheDeviceListEmbedded()
        Assert.True(f.Ui(Function() f.Main.ntabMain.SelectedTab Is f.Main.tpgStep0))
        Assert.True(f.Ui(Function() f.DeviceList.tlpMain.Parent Is f.Main.tpgStep1))
        Assert.True(f.Ui(Function() f.Member(Of FrmHostDefinition)("FrmHostDefinition") IsNot Nothing AndAlso f.Main.ntabMain.HideTabButton))
    End Sub

    <Fact>
    Public Sub ConnectsByBluetoothDiscoversAndDisconnects()
        ConnectAndDiscover(f.Main.rabBluetooth, f.Main.RabMode_ReadWriteAttr)
        Assert.Equal("AHU-1", f.Ui(Function() f.DeviceList.Utils_DS.DeviceList.Select("MACAddress = 4")(0)("DeviceName").ToString))

        ' One Previous from step 1 is enough to disconnect; the wait ends only when both step 0 is
        ' shown and the connection status is back to 0.
        f.Ui(Sub() f.Main.btnPrevious.PerformClick())
        Assert.True(f.WaitFor(Function() f.Main.ntabMain.SelectedTab Is f.Main.tpgStep0 AndAlso ModMain.p_ConnectionStatus = 0, 30))
    End Sub
    ''' <summary>Connects by the given connection type and discovers the stand-in's devices (step 1).</summary>
    Private Sub ConnectAndDiscover(connectionType As RadioButton, toolMode As RadioButton)
        f.Ui(Sub()
                 ' Both radio buttons are set in the same call as the Next click, so Next acts on
                 ' the chosen tool mode and connection type.
                 toolMode.Checked = True
                 connectionType.Checked = True
                 f.Main.btnNext.PerformClick()
             End Sub)
        ' The second argument is only the failure message: connection status and status bar text
        ' joined by a pipe.
        Assert.True(f.WaitFor(Function() ModMain.p_ConnectionStatus = 1 AndAlso f.Main.lblTitle.Text.EndsWith("Connected"), 60), f.Ui(Function() ModMain.p_ConnectionStatus & "|" & f.Main.ssStatusLabel.Text))
        f.Ui(Sub() f.DeviceList.btnDiscovery.PerformClick())
        ' Discovery counts as finished once its button is enabled again and at least two device
        ' rows exist, allowing up to 180 seconds.
        Assert.True(f.WaitFor(Function() f.DeviceList.btnDiscovery.Enabled AndAlso f.DeviceList.Utils_DS.DeviceList.Rows.Count >= 2, 180), f.Ui(Function() f.Main.ssStatusLabel.Text & "|" & ModMain.pallDiscoveredDevices.Count & "|" & ModMain.p_SupervDeviceReference & "|" & ModMain.p_TrunkNumber))
    End Sub

    Private Sub BackToStart()
        ' Two Previous clicks, for tests that have gone one step past the device list.
        f.Ui(Sub()
                 f.Main.btnPrevious.PerformClick()
                 f.Main.btnPrevious.PerformClick()
             End Sub)
        Assert.True(f.WaitFor(Function() f.Main.ntabMain.SelectedTab Is f.Main.tpgStep0 AndAlso ModMain.p_ConnectionStatus = 0, 30))
    End Sub

    <Fact>
    Public Sub UploadPlanStopsAtTheLicenceCheckOfEachRow()
        ConnectAndDiscover(f.Main.rabBluetooth, f.Main.RabMode_TransferToComputer)
        f.Ui(Sub()
                 f.DeviceList.Utils_DS.DeviceList.Select("MACAddress = 7")(0)("Selected") = True
                 ' AcceptChanges commits the Selected edit so the row no longer holds a pending
                 ' change.
                 f.DeviceList.Utils_DS.DeviceList.AcceptChanges()
                 ' PerformClick does nothing on a disabled button, so Next is enabled first.
                 f.Main.btnNext.Enabled = True
                 f.Main.btnNext.PerformClick()
             End Sub)
        ' Returns process status, status, load action, process step and status bar text joined by
        ' pipes, as in "-99|INVALID LICENSE|...".
        Dim rowState As Func(Of String) = Function() f.Ui(Function()
                                                            Dim r = f.DeviceList.Utils_DS.DeviceList.Select("MACAddress = 7")(0)
                                                            Return r("ProcessStatus").ToString & "|" & r("Status").ToString & "|" & r("LoadActionDisplay").ToString & "|" & ModMain.p_ProcessStep & "|" & f.Main.ssStatusLabel.Text
                                                        End Function)
        ' The licence server's stand-in refuses: the plan ends with the row refused by its licence.
        Assert.True(f.WaitFor(Function() ModMain.p_ProcessStep = 6, 120), rowState())
        Assert.StartsWith("-99|", rowState())
        ' The surrounding pipes make this match a whole field, not part of one.
        Assert.Contains("|INVALID LICENSE|", rowState())
        ' Disconnects and returns to step 0 so the next test in the collection starts from there.
        BackToStart()
    End Sub

End Class
