Imports SolreTra.APLT
Imports SolreTra.StateMachineEngine
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The end of a process: the retry of failed rows up to the attempt limit, the result icon, the
''' cancel of a running download, and the save of the window and settings on closing.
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

    ''' <summary>
    ''' The program started as a user starts it, on its own display and with a fresh profile: the user
    ''' closes the notice, moves the window and clicks File > Exit > Yes (xdotool). The process ends
    ''' (the data layer's engine threads are stopped) and the window's place is saved.
    ''' </summary>
    <Fact>
    Public Sub FileExitYesEndsTheProgramAndSavesTheWindow()
        Dim display As String = Nothing
        Dim xvfb As Process = AppFixture.StartXvfb(display)
        Dim profile As String = IO.Path.Combine(IO.Path.GetTempPath(), "aplt-exit-" & Guid.NewGuid().ToString("N"))
        Dim info As New ProcessStartInfo("mono", "SolreTra.APLT.exe") With {.UseShellExecute = False, .WorkingDirectory = AppContext.BaseDirectory}
        info.EnvironmentVariables("DISPLAY") = display
        info.EnvironmentVariables("XDG_CONFIG_HOME") = profile
        Dim program As Process = Process.Start(info)
        Dim xdo = Function(args As String) As String
                      Dim run As New ProcessStartInfo("xdotool", args) With {.UseShellExecute = False, .RedirectStandardOutput = True}
                      run.EnvironmentVariables("DISPLAY") = display
                      Using p As Process = Process.Start(run)
                          Return p.StandardOutput.ReadToEnd().Split({ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries).FirstOrDefault()
                      End Using
                  End Function
        Dim window = Function(name As String) As String
                         Dim id As String = Nothing
                         Dim limit As Date = Date.Now.AddSeconds(60)
                         While id Is Nothing AndAlso Date.Now < limit
                             id = xdo("search --onlyvisible --name ""^" & name & "$""")
                             If id Is Nothing Then Threading.Thread.Sleep(200)
                         End While
                         Assert.True(id IsNot Nothing, "No window " & name)
                         Return id
                     End Function
        Try
            xdo("mousemove --window " & window("OK") & " 8 8 click 1")
            Dim limit As Date = Date.Now.AddSeconds(30)
            While xdo("search --onlyvisible --name ""^APLT - No License$""") IsNot Nothing AndAlso Date.Now < limit : Threading.Thread.Sleep(200) : End While
            xdo("windowmove --sync " & window("APLT Application and Parameters Loading Tool") & " 0 0")
            xdo("mousemove --window " & window("MenuStrip1") & " 20 12 click 1")
            xdo("key Up Return")
            xdo("mousemove --window " & window("Yes") & " 8 8 click 1")
            Assert.True(program.WaitForExit(30000), "The program did not end")
            Dim saved As New ClsInitSettings(pGlobalInfo)
            Assert.True(saved.Load(IO.Path.Combine(profile, "SolreTra", "APLT", "1.0.0", "APLT", "InitialSettings.xml")) >= 0)
            Assert.Equal("0|0", saved.Last_WindowLocationX & "|" & saved.Last_WindowLocationY)
        Finally
            If Not program.HasExited Then program.Kill()
            xvfb.Kill()
            If IO.Directory.Exists(profile) Then IO.Directory.Delete(profile, True)
        End Try
    End Sub
End Class
