Imports SolreTra.APLT
Imports System.Windows.Forms
Imports Xunit

''' <summary>The Help and Test menus each a dialog the user closes.</summary>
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
End Class
