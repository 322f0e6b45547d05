Imports SolreTra.APLT
Imports SolreTra.StateMachineEngine
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The end of a process: the retry of failed rows up to the attempt limit, the result icon, the
''' cancel of a running download, and the question on closing.
''' </summary>
<Collection("app")>
Public Class ProcessTests
    Private ReadOnly f As AppFixture

    Public Sub New(fixture As AppFixture)
        f = fixture
    End Sub

    ''' <summary>Connects by Bluetooth to transfer to devices, discovers, and plans the device of the MAC.</summary>
    Private Function ConnectAndPlan(mac As Integer) As Utils_DS.DeviceListRow
        f.Ui(Sub()
                 f.Main.RabMode_TransferToDevice.Checked = True
                 f.Main.rabBluetooth.Checked = True
                 f.Main.btnNext.PerformClick()
             End Sub)
        Assert.True(f.WaitFor(Function() ModMain.p_ConnectionStatus = 1 AndAlso f.Main.lblTitle.Text.EndsWith("Connected"), 60))
        f.Ui(Sub() f.DeviceList.btnDiscovery.PerformClick())
        Assert.True(f.WaitFor(Function() f.DeviceList.btnDiscovery.Enabled AndAlso f.DeviceList.Utils_DS.DeviceList.Rows.Count >= 2, 180))
        Dim row As Utils_DS.DeviceListRow = f.Ui(Function()
                                                     Dim r As Utils_DS.DeviceListRow = f.DeviceList.Utils_DS.DeviceList.Select("MACAddress = " & mac)(0)
                                                     r.Selected = True
                                                     f.DeviceList.Utils_DS.DeviceList.AcceptChanges()
                                                     f.Main.btnNext.Enabled = True
                                                     f.Main.btnNext.PerformClick()
                                                     Return r
                                                 End Function)
        Assert.True(f.WaitFor(Function() ModMain.p_ProcessStep = 6, 120))
        ' The licence stand-in refuses; a licensed plan leaves the row in queue.
        f.Ui(Sub() row.ProcessStatus = CInt(ProcessStatus.InQueue))
        Return row
    End Function

    ''' <summary>A click of a button that the licensed plan would have enabled.</summary>
    Private Sub Click(button As Button)
        f.Ui(Sub() GetType(Button).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(button, New Object() {EventArgs.Empty}))
    End Sub

    <Fact>
    Public Sub RetriesAFailedRowUpToTheAttemptLimitThenShowsTheWarning()
        ' VAV-7 has no application file here: its transfer cannot start, so the row fails.
        Dim row = ConnectAndPlan(7)
        Dim limit As UShort = pInitSettings.MaxNumberOfAttempts
        Try
            f.Ui(Sub() pInitSettings.MaxNumberOfAttempts = 2)
            Click(f.Main.BtnDownload)
            Assert.True(f.WaitFor(Function() f.Main.picWarning.Visible, 120), f.Ui(Function() row.ProcessStatus & "|" & row.Attempt & "|" & f.Main.ssStatusLabel.Text))
            Assert.Equal("2|False", f.Ui(Function() row.Attempt & "|" & f.Main.picResult.Visible))
        Finally
            pInitSettings.MaxNumberOfAttempts = limit
            f.BackToStart()
        End Try
    End Sub

    <Fact>
    Public Sub ClosingDuringADownloadCancelsItInsteadOfTheNextAttempt()
        Dim row = ConnectAndPlan(7)
        Try
            Click(f.Main.BtnDownload)
            Post(f, Sub() f.Main.Close())
            Assert.StartsWith("Do you want to cancel the downloading process", AnswerMessage(f, DialogResult.Yes))
            Assert.True(f.WaitFor(Function() f.Main.lblTitle.Text.EndsWith("Downloading Process Cancelled"), 60), f.Ui(Function() f.Main.lblTitle.Text & "|" & row.Attempt))
            ' The failed row was not planned again for its second attempt; the window stays open.
            Assert.Equal("False|True", f.Ui(Function() ModMain.p_RecoverProcess & "|" & f.Main.Visible))
        Finally
            f.BackToStart()
        End Try
    End Sub

    <Fact>
    Public Sub ClosingAsksAndNoKeepsTheWindowOpen()
        Post(f, Sub() f.Main.Close())
        Assert.StartsWith("Do you really want to exit", AnswerMessage(f, DialogResult.No))
        Assert.True(f.WaitFor(Function() f.Main.Visible AndAlso Engine.Instance.IsStarted, 10))
    End Sub
End Class
