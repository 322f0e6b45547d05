''' <summary>
''' Tells the user that the application has no valid licence (and why, when the check says).
''' </summary>
Public Class FrmNoLicense
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adding the button after this label lets the bottom-docked button take its edge first, and
    ''' the Fill label then gets whatever space is left above it.
    ''' </summary>
    Private ReadOnly lblMessage As New Label With {.Dock = DockStyle.Fill, .Padding = New Padding(12), .TextAlign = ContentAlignment.MiddleLeft}
    Private ReadOnly btnOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}

    ''' <summary>The reason the licence check gave.</summary>
    Friend Property Message As String

    Public Sub New()
        MyBase.New()
        Me.Text = "APLT - No License"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        Me.ClientSize = New Size(420, 170)
        ' AcceptButton makes Enter press OK.
        Me.AcceptButton = btnOK
        Me.Controls.Add(lblMessage)
        Me.Controls.Add(btnOK)
        ' Closing in the Click handler ends the form even when it is shown without ShowDialog; in
        ' a modal dialog the button's DialogResult alone would already close it with OK.
        AddHandler btnOK.Click, Sub() Close()
    End Sub

    Private Sub FrmNoLicense_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The text is built at Load rather than in the constructor, so a Message set after
        ' construction but before the form is shown is included; a null or empty Message leaves
        ' only the two fixed sentences, separated by a blank line.
        lblMessage.Text = "No valid license for " & APP_NAME & " (" & APP_DESCRIPTION & ") was found." & vbCrLf & vbCrLf &
                          If(String.IsNullOrEmpty(Message), "", Message & vbCrLf & vbCrLf) &
                          "Transfers to and from controllers need their licenses; please activate them with the license manager."
    End Sub
End Class
