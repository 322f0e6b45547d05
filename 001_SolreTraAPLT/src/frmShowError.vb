' Error dialog that OK closes with an OK result; TranslateUI replaces its caption and control
' texts.
Option Strict On
Option Explicit On
Option Infer On

''' <summary> Form to show error </summary>
Public Class frmShowError

    Private Const TRANSLATE_CONTEXT As String = "ShowError"
    Private mblnIsTranslated As Boolean = False

    Public Sub New()

        ' This call is required by the form designer.
        Try
            InitializeComponent()
        Catch ex As Exception
            ' If designer setup fails, the error is shown and construction still completes.
            MsgBox("Error: " & ex.Message, vbCritical, "Program Error")
        End Try

    End Sub


    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles Button_OK.Click

        DialogResult = DialogResult.OK
        Close()

    End Sub

    Private Sub CopyToolStripMenuItem_Click(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' Parameters share the controls' names, so Me. is needed to reach the controls.
    ''' </summary>
    Public Sub TranslateUI(ByVal FormTitle As String, ByVal CheckBox_HideErrors As String, ByVal TSMI_Copy As String, ByVal Button_OK As String)

        Me.Text = FormTitle
        Me.CheckBox_HideErrors.Text = CheckBox_HideErrors
        Me.TSMI_Copy.Text = TSMI_Copy
        Me.Button_OK.Text = Button_OK

    End Sub

End Class
