<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_ExcelWksSelect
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
        Me.TableLayoutPanel_Main = New System.Windows.Forms.TableLayoutPanel()
        Me.TabControl_WorkSheets = New System.Windows.Forms.TabControl()
        Me.FlowLayoutPanel_Buttons = New System.Windows.Forms.FlowLayoutPanel()
        Me.Button_Cancel = New System.Windows.Forms.Button()
        Me.Button_OK = New System.Windows.Forms.Button()
        Me.Panel_DropDown = New System.Windows.Forms.Panel()
        Me.Label_SelectWks = New System.Windows.Forms.Label()
        Me.TableLayoutPanel_Main.SuspendLayout()
        Me.FlowLayoutPanel_Buttons.SuspendLayout()
        Me.Panel_DropDown.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel_Main
        '
        Me.TableLayoutPanel_Main.ColumnCount = 1
        Me.TableLayoutPanel_Main.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel_Main.Controls.Add(Me.TabControl_WorkSheets, 0, 1)
        Me.TableLayoutPanel_Main.Controls.Add(Me.FlowLayoutPanel_Buttons, 0, 2)
        Me.TableLayoutPanel_Main.Controls.Add(Me.Panel_DropDown, 0, 0)
        Me.TableLayoutPanel_Main.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel_Main.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel_Main.Name = "TableLayoutPanel_Main"
        Me.TableLayoutPanel_Main.RowCount = 3
        Me.TableLayoutPanel_Main.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        Me.TableLayoutPanel_Main.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel_Main.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.TableLayoutPanel_Main.Size = New System.Drawing.Size(738, 514)
        Me.TableLayoutPanel_Main.TabIndex = 4
        '
        'TabControl_WorkSheets
        '
        Me.TabControl_WorkSheets.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl_WorkSheets.Location = New System.Drawing.Point(3, 39)
        Me.TabControl_WorkSheets.Name = "TabControl_WorkSheets"
        Me.TabControl_WorkSheets.SelectedIndex = 0
        Me.TabControl_WorkSheets.Size = New System.Drawing.Size(732, 438)
        Me.TabControl_WorkSheets.TabIndex = 4
        '
        'FlowLayoutPanel_Buttons
        '
        Me.FlowLayoutPanel_Buttons.Controls.Add(Me.Button_Cancel)
        Me.FlowLayoutPanel_Buttons.Controls.Add(Me.Button_OK)
        Me.FlowLayoutPanel_Buttons.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel_Buttons.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.FlowLayoutPanel_Buttons.Location = New System.Drawing.Point(3, 483)
        Me.FlowLayoutPanel_Buttons.Name = "FlowLayoutPanel_Buttons"
        Me.FlowLayoutPanel_Buttons.Size = New System.Drawing.Size(732, 28)
        Me.FlowLayoutPanel_Buttons.TabIndex = 0
        '
        'Button_Cancel
        '
        Me.Button_Cancel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Button_Cancel.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Button_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button_Cancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Cancel.Location = New System.Drawing.Point(654, 3)
        Me.Button_Cancel.Name = "Button_Cancel"
        Me.Button_Cancel.Size = New System.Drawing.Size(75, 23)
        Me.Button_Cancel.TabIndex = 11
        Me.Button_Cancel.Text = "Cancel"
        Me.Button_Cancel.UseVisualStyleBackColor = False
        '
        'Button_OK
        '
        Me.Button_OK.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Button_OK.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Button_OK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_OK.Location = New System.Drawing.Point(573, 3)
        Me.Button_OK.Name = "Button_OK"
        Me.Button_OK.Size = New System.Drawing.Size(75, 23)
        Me.Button_OK.TabIndex = 10
        Me.Button_OK.Text = "OK"
        Me.Button_OK.UseVisualStyleBackColor = False
        '
        'Panel_DropDown
        '
        Me.Panel_DropDown.Controls.Add(Me.Label_SelectWks)
        Me.Panel_DropDown.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel_DropDown.Location = New System.Drawing.Point(3, 3)
        Me.Panel_DropDown.Name = "Panel_DropDown"
        Me.Panel_DropDown.Size = New System.Drawing.Size(732, 30)
        Me.Panel_DropDown.TabIndex = 1
        '
        'Label_SelectWks
        '
        Me.Label_SelectWks.AutoSize = True
        Me.Label_SelectWks.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label_SelectWks.Location = New System.Drawing.Point(9, 6)
        Me.Label_SelectWks.Name = "Label_SelectWks"
        Me.Label_SelectWks.Size = New System.Drawing.Size(305, 13)
        Me.Label_SelectWks.TabIndex = 1000
        Me.Label_SelectWks.Text = "Please select the worksheet you would like to import"
        '
        'frm_ExcelWksSelect
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(738, 514)
        Me.Controls.Add(Me.TableLayoutPanel_Main)
        Me.Name = "frm_ExcelWksSelect"
        Me.Text = "frm_ExcelWksSelect"
        Me.TableLayoutPanel_Main.ResumeLayout(False)
        Me.FlowLayoutPanel_Buttons.ResumeLayout(False)
        Me.Panel_DropDown.ResumeLayout(False)
        Me.Panel_DropDown.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TableLayoutPanel_Main As TableLayoutPanel
    Friend WithEvents TabControl_WorkSheets As TabControl
    Friend WithEvents FlowLayoutPanel_Buttons As FlowLayoutPanel
    Friend WithEvents Button_Cancel As Button
    Friend WithEvents Button_OK As Button
    Friend WithEvents Panel_DropDown As Panel
    Friend WithEvents Label_SelectWks As Label
End Class
