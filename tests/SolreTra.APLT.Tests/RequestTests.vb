Imports SolreTra.APLT
Imports Xunit

''' <summary>
''' The requests the program sends to the data layer once connected (device info, the load command),
''' read back as the program reads them.
''' </summary>
<Collection("app")>
Public Class RequestTests
    Private ReadOnly f As AppFixture

    Public Sub New(fixture As AppFixture)
        f = fixture
    End Sub

    ''' <summary>
    ''' Selects Bluetooth on the start page and presses Next, then waits up to 60 s for connection
    ''' status 1 and a title ending in "Connected".
    ''' </summary>
    Private Sub Connect()
        f.Ui(Sub()
                 f.Main.rabBluetooth.Checked = True
                 f.Main.btnNext.PerformClick()
             End Sub)
        Assert.True(f.WaitFor(Function() ModMain.p_ConnectionStatus = 1 AndAlso f.Main.lblTitle.Text.EndsWith("Connected"), 60))
    End Sub

    ''' <summary>
    ''' Previous takes the window back and drops the connection; waiting for status 0 makes the next
    ''' test start disconnected.
    ''' </summary>
    Private Sub Disconnect()
        f.Ui(Sub() f.Main.btnPrevious.PerformClick())
        Assert.True(f.WaitFor(Function() ModMain.p_ConnectionStatus = 0, 30))
    End Sub

    <Fact>
    Public Sub ReadsTheDeviceInformationOfAController()
        Connect()
        ' The device is MAC 7 behind router MAC 255; the expected name, model and instance below
        ' are what the data layer answers for it.
        Dim info As New ClsControllerInfo With {.MacAddress = 7, .RouterMacAddress = 255}
        ModMain.GetControllerInfo(info)
        ' Disconnecting before the assertions means a failed assertion still leaves the program
        ' disconnected.
        Disconnect()
        Assert.True(info.IsValidData)
        Assert.Equal("VAV-7", info.DeviceName)
        Assert.Equal("MS-VMA1610-0", info.ModelName)
        Assert.Equal(1007UL, info.InstanceNumber)
    End Sub

    <Fact>
    Public Sub TheLoadCommandIsTakenByTheDataLayer()
        Connect()
        Dim info As New ClsControllerInfo With {.MacAddress = 7, .RouterMacAddress = 255, .InstanceNumber = 1007, .DeviceName = "VAV-7",
                                                .ModelName = "MS-VMA1610-0", .DownloadCAFFilename = "/tmp/VAV-7.caf"}
        info.OperationType = SolreTra.Garvevex.DataAccess.Synchronization.Common.OperationType.TRFFDWN
        ' BuildLoadRequest turns the filled info into a request string, and the bridge returns the
        ' data layer's raw reply text.
        Dim reply As String = ModMain.mobjBridge.Request(ModMain.BuildLoadRequest(info))
        Disconnect()
        ' The whole reply is the failure message, so a refusal shows its full text.
        Assert.True(reply.Contains("Name=""OK"""), reply)
    End Sub
End Class
