<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmShowError
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.SplitContainer_Main = New System.Windows.Forms.SplitContainer()
        Me.RichTextBox_Message = New System.Windows.Forms.RichTextBox()
        Me.CheckBox_HideErrors = New System.Windows.Forms.CheckBox()
        Me.Button_OK = New System.Windows.Forms.Button()
        Me.ContextMenuStrip_TextBox = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.TSMI_Copy = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.SplitContainer_Main, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer_Main.Panel1.SuspendLayout()
        Me.SplitContainer_Main.Panel2.SuspendLayout()
        Me.SplitContainer_Main.SuspendLayout()
        Me.ContextMenuStrip_TextBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'SplitContainer_Main
        '
        Me.SplitContainer_Main.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer_Main.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SplitContainer_Main.IsSplitterFixed = True
        Me.SplitContainer_Main.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer_Main.Name = "SplitContainer_Main"
        Me.SplitContainer_Main.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer_Main.Panel1
        '
        Me.SplitContainer_Main.Panel1.Controls.Add(Me.RichTextBox_Message)
        '
        'SplitContainer_Main.Panel2
        '
        Me.SplitContainer_Main.Panel2.Controls.Add(Me.CheckBox_HideErrors)
        Me.SplitContainer_Main.Panel2.Controls.Add(Me.Button_OK)
        Me.SplitContainer_Main.Panel2MinSize = 30
        Me.SplitContainer_Main.Size = New System.Drawing.Size(639, 462)
        Me.SplitContainer_Main.SplitterDistance = 428
        Me.SplitContainer_Main.TabIndex = 4
        '
        'RichTextBox_Message
        '
        Me.RichTextBox_Message.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.RichTextBox_Message.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RichTextBox_Message.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RichTextBox_Message.ForeColor = System.Drawing.Color.Red
        Me.RichTextBox_Message.Location = New System.Drawing.Point(0, 0)
        Me.RichTextBox_Message.Name = "RichTextBox_Message"
        Me.RichTextBox_Message.ReadOnly = True
        Me.RichTextBox_Message.Size = New System.Drawing.Size(639, 428)
        Me.RichTextBox_Message.TabIndex = 2
        Me.RichTextBox_Message.Text = ""
        '
        'CheckBox_HideErrors
        '
        Me.CheckBox_HideErrors.AutoSize = True
        Me.CheckBox_HideErrors.Dock = System.Windows.Forms.DockStyle.Left
        Me.CheckBox_HideErrors.Location = New System.Drawing.Point(0, 0)
        Me.CheckBox_HideErrors.Name = "CheckBox_HideErrors"
        Me.CheckBox_HideErrors.Size = New System.Drawing.Size(245, 30)
        Me.CheckBox_HideErrors.TabIndex = 1
        Me.CheckBox_HideErrors.Text = "Don't show error messages again for 3 minutes"
        Me.CheckBox_HideErrors.UseVisualStyleBackColor = True
        '
        'Button_OK
        '
        Me.Button_OK.AutoSize = True
        Me.Button_OK.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Button_OK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Button_OK.Dock = System.Windows.Forms.DockStyle.Right
        Me.Button_OK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_OK.Location = New System.Drawing.Point(564, 0)
        Me.Button_OK.Name = "Button_OK"
        Me.Button_OK.Size = New System.Drawing.Size(75, 30)
        Me.Button_OK.TabIndex = 0
        Me.Button_OK.Text = "OK"
        Me.Button_OK.UseVisualStyleBackColor = False
        '
        'ContextMenuStrip_TextBox
        '
        Me.ContextMenuStrip_TextBox.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TSMI_Copy})
        Me.ContextMenuStrip_TextBox.Name = "ContextMenuStrip_TextBox"
        Me.ContextMenuStrip_TextBox.Size = New System.Drawing.Size(103, 26)
        '
        'TSMI_Copy
        '
        Me.TSMI_Copy.Name = "TSMI_Copy"
        Me.TSMI_Copy.Size = New System.Drawing.Size(102, 22)
        Me.TSMI_Copy.Text = "Copy"
        '
        'frmShowError
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(639, 462)
        Me.Controls.Add(Me.SplitContainer_Main)
        Me.Name = "frmShowError"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Show Error"
        Me.SplitContainer_Main.Panel1.ResumeLayout(False)
        Me.SplitContainer_Main.Panel2.ResumeLayout(False)
        Me.SplitContainer_Main.Panel2.PerformLayout()
        CType(Me.SplitContainer_Main, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer_Main.ResumeLayout(False)
        Me.ContextMenuStrip_TextBox.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SplitContainer_Main As System.Windows.Forms.SplitContainer
    Friend WithEvents RichTextBox_Message As System.Windows.Forms.RichTextBox
    Friend WithEvents CheckBox_HideErrors As System.Windows.Forms.CheckBox
    Friend WithEvents Button_OK As System.Windows.Forms.Button
    Friend WithEvents ContextMenuStrip_TextBox As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents TSMI_Copy As System.Windows.Forms.ToolStripMenuItem
End Class
