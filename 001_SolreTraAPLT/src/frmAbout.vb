''' <summary>
''' Help > About: product, version, copyright and company.
''' </summary>
Public Class frmAbout
    Inherits System.Windows.Forms.Form

    Private ReadOnly lblInfo As New Label With {.Dock = DockStyle.Fill, .Padding = New Padding(12), .TextAlign = ContentAlignment.MiddleLeft}
    ''' <summary>
    ''' With DialogResult.OK, a click closes a ShowDialog window without any Click handler.
    ''' </summary>
    Private ReadOnly btnOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}

    ''' <summary>
    ''' Set these before showing the form; Load reads them once.
    ''' </summary>
    Friend Property Product_Name As String
    Friend Property Application_Version As String
    Friend Property Application_Copyright As String
    Friend Property Application_CompanyName As String

    Public Sub New()
        MyBase.New()
        Me.Text = "About APLT"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        Me.ClientSize = New Size(400, 160)
        Me.AcceptButton = btnOK
        ' The label is added before the button, so the Fill label gets only the space the
        ' bottom-docked button leaves.
        Me.Controls.Add(lblInfo)
        Me.Controls.Add(btnOK)
    End Sub

    Private Sub FrmAbout_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' A property left as Nothing gives an empty line here, because VB's & treats Nothing as an
        ' empty string.
        lblInfo.Text = Product_Name & vbCrLf & "Version " & Application_Version & vbCrLf & vbCrLf & Application_Copyright & vbCrLf & Application_CompanyName
    End Sub
End Class
