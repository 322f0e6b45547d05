Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports SolreTra.APLT
Imports Xunit

''' <summary>
''' Runs the program's main window on its own UI thread, as a user starts it: on a private X
''' display (Xvfb) when none is set, with the shipped ProgramData installed where the program
''' reads it (CommonApplicationData), and a fresh user profile (its settings and RefData copy).
''' </summary>
Public Class AppFixture
    Implements IDisposable

    Private ReadOnly xvfb As Process
    Private ReadOnly uiThread As Thread
    Private ReadOnly ready As New ManualResetEventSlim(False)
    Private ReadOnly userProfile As String = Path.Combine(Path.GetTempPath(), "aplt-user-" & Guid.NewGuid().ToString("N"))
    Public Main As FrmMain
    Public StartError As Exception

    Public Sub New()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", userProfile)
        If String.IsNullOrEmpty(Environment.GetEnvironmentVariable("DISPLAY")) Then
            Dim display As String = Nothing
            xvfb = StartXvfb(display)
            Environment.SetEnvironmentVariable("DISPLAY", display)
        End If
        InstallProgramData()
        uiThread = New Thread(Sub()
                                  Try
                                      Main = New FrmMain()
                                      AddHandler Main.Shown, Sub() ready.Set()
                                      Application.Run(Main)
                                  Catch ex As Exception
                                      StartError = ex
                                      ready.Set()
                                  End Try
                              End Sub)
        uiThread.SetApartmentState(ApartmentState.STA)
        uiThread.IsBackground = True
        uiThread.Start()
        ready.Wait(TimeSpan.FromSeconds(60))
        If Main Is Nothing Then Throw New InvalidOperationException("The main window did not start", StartError)
        ' The user closes the start's no-licence notice with its OK (the licence stand-in refuses).
        Ui(Sub() Application.OpenForms.OfType(Of FrmNoLicense)().Single().AcceptButton.PerformClick())
        Assert.True(WaitFor(Function() Not Application.OpenForms.OfType(Of FrmNoLicense)().Any(), 30), "The no-licence notice's OK did not close it")
    End Sub

    ''' <summary>Starts a private X display (Xvfb) and waits until it takes clients.</summary>
    Public Shared Function StartXvfb(ByRef display As String) As Process
        Dim number As Integer = 90 + New Random().Next(800)
        While File.Exists("/tmp/.X" & number & "-lock") OrElse File.Exists("/tmp/.X11-unix/X" & number) : number += 1 : End While
        Dim server As Process = Process.Start(New ProcessStartInfo("Xvfb", ":" & number & " -screen 0 1400x900x24 -nolisten tcp -noreset") With {.UseShellExecute = False})
        display = ":" & number
        Dim waited As Integer = 0
        While Not File.Exists("/tmp/.X11-unix/X" & number) AndAlso waited < 300 : Thread.Sleep(100) : waited += 1 : End While
        Return server
    End Function

    ''' <summary>Ends the X display with a TERM signal, so that it removes its lock and socket files.</summary>
    Public Shared Sub StopXvfb(server As Process)
        If Not server.HasExited Then Process.Start("kill", CStr(server.Id)).WaitForExit()
        server.WaitForExit(10000)
    End Sub

    ''' <summary>The folder of the README's install that the program reads its Excel templates and manual from.</summary>
    Public Shared ReadOnly InstalledAppFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "SolreTra", "APLT", "1.0.0", "APLT")

    ''' <summary>The README's install: ProgramData, then the Excel templates and the user manual.</summary>
    Private Shared Sub InstallProgramData()
        Dim part As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "..", "..", "..", "..", "..", "001_SolreTraAPLT"))
        CopyFolder(Path.Combine(part, "ProgramData"), Path.Combine(Path.GetDirectoryName(Path.GetDirectoryName(InstalledAppFolder)), "ProgramData"))
        CopyFolder(Path.Combine(part, "Templates"), Path.Combine(InstalledAppFolder, "Templates"))
        CopyFolder(Path.Combine(part, "Docs"), Path.Combine(InstalledAppFolder, "Docs"))
    End Sub

    Public Shared Sub CopyFolder(source As String, target As String)
        For Each file As String In Directory.GetFiles(source, "*", SearchOption.AllDirectories)
            Dim dest As String = Path.Combine(target, file.Substring(source.Length + 1))
            Directory.CreateDirectory(Path.GetDirectoryName(dest))
            IO.File.Copy(file, dest, True)
        Next
    End Sub

    ''' <summary>Runs an action on the UI thread.</summary>
    Public Function Ui(Of T)(action As Func(Of T)) As T
        Return CType(Main.Invoke(action), T)
    End Function

    Public Sub Ui(action As Action)
        Main.Invoke(action)
    End Sub

    ''' <summary>Waits (at most the given seconds) until the condition, checked on the UI thread, holds.</summary>
    Public Function WaitFor(condition As Func(Of Boolean), seconds As Integer) As Boolean
        Dim limit As Date = Date.Now.AddSeconds(seconds)
        While Date.Now < limit
            If Ui(condition) Then Return True
            Thread.Sleep(200)
        End While
        Return Ui(condition)
    End Function

    ''' <summary>A private member of the main window (the embedded device list, the host list editor).</summary>
    Public Function Member(Of T)(name As String) As T
        Return CType(GetType(FrmMain).GetProperty(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Main), T)
    End Function

    ''' <summary>Back to step 0 one step at a time, as a user does: step 2 reads the controllers again first.</summary>
    Public Sub BackToStart()
        For i As Integer = 1 To 3
            If WaitFor(Function() Main.ntabMain.SelectedTab Is Main.tpgStep0 OrElse Main.btnPrevious.Enabled, 60) AndAlso
               Ui(Function() Main.ntabMain.SelectedTab IsNot Main.tpgStep0) Then Ui(Sub() Main.btnPrevious.PerformClick())
        Next
        Assert.True(WaitFor(Function() ModMain.p_ConnectionStatus = 0 AndAlso Main.btnNext.Enabled, 30),
                    Ui(Function() "Not back at the start: step " & ModMain.p_ProcessStep & ", connection status " & ModMain.p_ConnectionStatus & ", status " & Main.ssStatusLabel.Text &
                                            ", open windows: " & String.Join(", ", Application.OpenForms.Cast(Of Form)().Select(Function(w) w.Text))))
    End Sub

    Public ReadOnly Property DeviceList As FrmDeviceList
        Get
            Return Member(Of FrmDeviceList)("MobjControllerList")
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Ui(Sub()
                   ModMain.p_ForceFormClose = True
                   Main.Close()
               End Sub)
        Catch ex As Exception
        End Try
        uiThread.Join(TimeSpan.FromSeconds(10))
        If xvfb IsNot Nothing Then StopXvfb(xvfb)
        If Directory.Exists(userProfile) Then Directory.Delete(userProfile, True)
    End Sub
End Class

<CollectionDefinition("app")>
Public Class AppCollection
    Implements ICollectionFixture(Of AppFixture)
End Class
