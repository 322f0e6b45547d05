''' <summary>
''' Shows a PDF (the user manual) in a browser control when no program is associated with it.
''' </summary>
Public Class FrmShowPDF
    Inherits System.Windows.Forms.Form

    Private ReadOnly wbrPDF As New WebBrowser With {.Dock = DockStyle.Fill}

    Friend Property PDF_filename As String

    Public Sub New()
        MyBase.New()
        Me.Text = "APLT - User Manual"
        Me.ClientSize = New Size(900, 700)
        Me.Controls.Add(wbrPDF)
    End Sub

    Private Sub FrmShowPDF_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.Text = "APLT - " & IO.Path.GetFileName(PDF_filename)
        wbrPDF.Navigate(New Uri(PDF_filename))
    End Sub
End Class
