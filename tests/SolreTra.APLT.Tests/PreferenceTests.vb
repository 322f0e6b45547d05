Imports System.Windows.Forms
Imports SolreTra.APLT
Imports Xunit

''' <summary>File ▸ Preferences: the settings are shown, changed, saved and read back.</summary>
<Collection("app")>
Public Class PreferenceTests
    Implements IDisposable
    ''' <summary>
    ''' The shared fixture xUnit passes to every test in the "app" collection; all tests drive the
    ''' same running main window through it.
    ''' </summary>
    Private ReadOnly f As AppFixture

    ''' <summary>
    ''' This runs after each test, even one that failed, so a preference dialog left open cannot
    ''' block the next test in the collection.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        CloseDialogs(f)
    End Sub

    Public Sub New(fixture As AppFixture)
        f = fixture
    End Sub

    <Fact>
    Public Sub LoadsChangesSavesAndReadsBackThePreferences()
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "aplt-export")
        ' The current export folder is read on the UI thread so it can be put back at the end,
        ' because the saved settings file is shared with later tests.
        Dim before As String = f.Ui(Function() ModMain.pInitSettings.ExportFolderPath)
        ' The click is posted with BeginInvoke, so the test thread stays free while the modal
        ' dialog runs its own message loop.
        Post(f, Sub() f.Main.mnuFilePreference.PerformClick())
        Dim pref = WaitForm(Of FrmPreference)(f)
        Dim shown As String = f.Ui(Function() pref.nudMaxNumbParallelDownload.Value & "|" & pref.btnOK.Enabled)
        ' The dialog must open showing the stored value, with OK disabled until something is
        ' changed.
        Assert.Equal(f.Ui(Function() ModMain.pInitSettings.MaxNumbParallelDownload) & "|False", shown)

        f.Ui(Sub()
                 pref.txtExportFolderPath.Text = folder
                 ' Toggling between 6 and 7 always yields a value that differs from the stored one
                 ' (stored 7 gives 6, anything else gives 7), so the edit always counts as a
                 ' change and enables OK.
                 pref.NudMaxNumberOfAttempts.Value = If(pref.NudMaxNumberOfAttempts.Value = 7, 6, 7)
             End Sub)
        Dim attempts As Integer = f.Ui(Function() CInt(pref.NudMaxNumberOfAttempts.Value))
        Assert.True(f.Ui(Function() pref.btnOK.Enabled))
        f.Ui(Sub() pref.btnOK.PerformClick())
        ' The dialog is disposed once OK has saved and closed it.
        Assert.True(f.WaitFor(Function() pref.IsDisposed, 30))

        ' A fresh ClsInitSettings reads the file on disk, so the check covers what was persisted
        ' rather than the in-memory pInitSettings; a Load result of 0 is taken as success.
        Dim readBack As New ClsInitSettings(ModMain.pGlobalInfo)
        Assert.Equal(0, readBack.Load())
        Assert.Equal(folder & "|" & attempts, readBack.ExportFolderPath & "|" & readBack.MaxNumberOfAttempts)
        ' Only the export folder is restored; the attempt limit keeps its toggled value.
        f.Ui(Sub()
                 ModMain.pInitSettings.ExportFolderPath = before
                 ModMain.pInitSettings.Save()
             End Sub)
    End Sub

    <Fact>
    Public Sub CancelLeavesTheSettingsAsTheyWere()
        Dim before As String = f.Ui(Function() ModMain.pInitSettings.UploadFolderPath)
        Post(f, Sub() f.Main.mnuFilePreference.PerformClick())
        Dim pref = WaitForm(Of FrmPreference)(f)
        ' Both steps run in one UI call, so the typed path exists only until Cancel closes the
        ' dialog.
        f.Ui(Sub()
                 pref.TxtUploadFolderPath.Text = "/tmp/aplt-not-kept"
                 pref.btnCancel.PerformClick()
             End Sub)
        Assert.True(f.WaitFor(Function() pref.IsDisposed, 30))
        Assert.Equal(before, f.Ui(Function() ModMain.pInitSettings.UploadFolderPath))
    End Sub

    <Fact>
    Public Sub ASettingsFileWithAnotherRootIsNotReadAsZeros()
        Dim file As String = TempFile(".xml")
        ' The file is well-formed XML but has a root the loader does not take as settings; the
        ' numeric settings must keep their defaults rather than read as zero.
        IO.File.WriteAllText(file, "<Settings><Preferences /></Settings>")
        Dim settings As New ClsInitSettings(ModMain.pGlobalInfo)
        ' The return value of Load is ignored; only the fields it leaves behind are checked.
        settings.Load(file)
        Assert.Equal(ClsInitSettings.DFLT_UDP_PORT & "|" & ClsInitSettings.DFLT_MAX_NUMB_PARALLEL_DOWNLOAD, settings.UDPPort & "|" & settings.MaxNumbParallelDownload)
    End Sub
End Class
