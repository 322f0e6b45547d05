Imports SolreTra.APLT
Imports System.Windows.Forms
Imports Xunit

''' <summary>The Help and Test menus each a dialog the user closes; the program's Help and File > Exit as a user starts it.</summary>
<Collection("app")>
Public Class MenuTests
    Private ReadOnly f As AppFixture

    Public Sub New(fixture As AppFixture)
        f = fixture
    End Sub

    ''' <summary>Starts the action as a user's click (it shows a modal dialog) and returns the dialog.</summary>
    Private Function OpenDialog(Of T As Form)(click As Action) As T
        Post(f, click)
        Return WaitForm(Of T)(f)
    End Function

    <Fact>
    Public Sub HelpLicensingShowsTheRefusalOfTheLicenceServer()
        Dim dialog = OpenDialog(Of FrmNoLicense)(Sub() f.Main.mnuHelpLicensing.PerformClick())
        Dim message As String = f.Ui(Function() dialog.Message)
        f.Ui(Sub() dialog.DialogResult = DialogResult.OK)
        Assert.False(String.IsNullOrEmpty(message))
        dialog = OpenDialog(Of FrmNoLicense)(Sub() f.Main.mnuTestNoLicenseDialog.PerformClick())
        f.Ui(Sub() dialog.DialogResult = DialogResult.OK)
        Dim about = OpenDialog(Of frmAbout)(Sub() f.Main.mnuHelpAbout.PerformClick())
        Assert.Contains("APLT", f.Ui(Function() about.Product_Name))
        f.Ui(Sub() about.DialogResult = DialogResult.OK)
        Assert.True(f.WaitFor(Function() f.Main.Enabled, 30))
    End Sub

    <Fact>
    Public Sub HelpShowUserManualOpensTheInstalledManual()
        ' The manual of the README's install, in the all-users folder that the window names after the test host here.
        AppFixture.CopyFolder(IO.Path.Combine(AppFixture.InstalledAppFolder, "Docs"), f.Ui(Function() pGlobalInfo.AllUsersAppPath & "\Docs"))
        Dim manual = OpenDialog(Of FrmShowPDF)(Sub() f.Main.mnuHelpShowUserManual.PerformClick())
        Assert.EndsWith("APLT_User_Manual.pdf", f.Ui(Function() manual.Text))
        f.Ui(Sub() manual.Close())
    End Sub

    ''' <summary>
    ''' The program started as a user starts it, on its own display and with a new user's profile,
    ''' clicked with xdotool: its first start shows the release history beside the program; File >
    ''' Exit > Yes ends the process (the data layer's engine threads are stopped) and saves the
    ''' window's place.
    ''' </summary>
    <Fact>
    Public Sub StartedProgramShowsTheReleaseHistoryAndFileExitYesEndsIt()
        Dim display As String = Nothing
        Dim xvfb As Process = AppFixture.StartXvfb(display)
        Dim profile As String = IO.Path.Combine(IO.Path.GetTempPath(), "aplt-exit-" & Guid.NewGuid().ToString("N"))
        Dim info As New ProcessStartInfo("mono", "SolreTra.APLT.exe") With {.UseShellExecute = False, .WorkingDirectory = AppContext.BaseDirectory}
        info.EnvironmentVariables("DISPLAY") = display
        info.EnvironmentVariables("XDG_CONFIG_HOME") = profile
        info.EnvironmentVariables("HOME") = profile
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
            ' A new user's first start also shows the release history.
            xdo("mousemove --window " & window("&OK") & " 8 8 click 1")
            Dim limit As Date = Date.Now.AddSeconds(30)
            While xdo("search --onlyvisible --name ""^(APLT - No License|Release History)$""") IsNot Nothing AndAlso Date.Now < limit : Threading.Thread.Sleep(200) : End While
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
            AppFixture.StopXvfb(xvfb)
            If IO.Directory.Exists(profile) Then IO.Directory.Delete(profile, True)
        End Try
    End Sub
End Class
