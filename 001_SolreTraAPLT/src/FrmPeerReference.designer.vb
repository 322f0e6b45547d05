<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmPeerReference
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
        Me.TlpMain = New System.Windows.Forms.TableLayoutPanel()
        Me.LblDevInstanceNumber = New System.Windows.Forms.Label()
        Me.CmbDevInstanceNumber = New System.Windows.Forms.ComboBox()
        Me.TxtDevInstanceNumber = New System.Windows.Forms.TextBox()
        Me.LblObjectIdentifier = New System.Windows.Forms.Label()
        Me.CmbObjectIdentifier = New System.Windows.Forms.ComboBox()
        Me.TxtObjectIdentifierInstance = New System.Windows.Forms.TextBox()
        Me.tlpBottom = New System.Windows.Forms.TableLayoutPanel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.ErrorProvider = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.TlpMain.SuspendLayout()
        Me.tlpBottom.SuspendLayout()
        CType(Me.ErrorProvider, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TlpMain
        '
        Me.TlpMain.ColumnCount = 5
        Me.TlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TlpMain.Controls.Add(Me.LblDevInstanceNumber, 1, 1)
        Me.TlpMain.Controls.Add(Me.CmbDevInstanceNumber, 2, 1)
        Me.TlpMain.Controls.Add(Me.TxtDevInstanceNumber, 3, 1)
        Me.TlpMain.Controls.Add(Me.LblObjectIdentifier, 1, 3)
        Me.TlpMain.Controls.Add(Me.CmbObjectIdentifier, 2, 3)
        Me.TlpMain.Controls.Add(Me.TxtObjectIdentifierInstance, 3, 3)
        Me.TlpMain.Controls.Add(Me.tlpBottom, 0, 5)
        Me.TlpMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TlpMain.Location = New System.Drawing.Point(0, 0)
        Me.TlpMain.Name = "TlpMain"
        Me.TlpMain.RowCount = 6
        Me.TlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 11.0!))
        Me.TlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TlpMain.Size = New System.Drawing.Size(480, 150)
        Me.TlpMain.TabIndex = 0
        '
        'LblDevInstanceNumber
        '
        Me.LblDevInstanceNumber.AutoSize = True
        Me.LblDevInstanceNumber.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblDevInstanceNumber.Location = New System.Drawing.Point(45, 24)
        Me.LblDevInstanceNumber.Margin = New System.Windows.Forms.Padding(3)
        Me.LblDevInstanceNumber.Name = "LblDevInstanceNumber"
        Me.LblDevInstanceNumber.Size = New System.Drawing.Size(148, 22)
        Me.LblDevInstanceNumber.TabIndex = 0
        Me.LblDevInstanceNumber.Text = "Instance Number (BACnet ID)"
        Me.LblDevInstanceNumber.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CmbDevInstanceNumber
        '
        Me.CmbDevInstanceNumber.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CmbDevInstanceNumber.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbDevInstanceNumber.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmbDevInstanceNumber.FormattingEnabled = True
        Me.CmbDevInstanceNumber.Location = New System.Drawing.Point(199, 24)
        Me.CmbDevInstanceNumber.Name = "CmbDevInstanceNumber"
        Me.CmbDevInstanceNumber.Size = New System.Drawing.Size(150, 22)
        Me.CmbDevInstanceNumber.TabIndex = 1
        '
        'TxtDevInstanceNumber
        '
        Me.TxtDevInstanceNumber.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtDevInstanceNumber.Location = New System.Drawing.Point(355, 24)
        Me.TxtDevInstanceNumber.MaxLength = 10
        Me.TxtDevInstanceNumber.Name = "TxtDevInstanceNumber"
        Me.TxtDevInstanceNumber.Size = New System.Drawing.Size(80, 20)
        Me.TxtDevInstanceNumber.TabIndex = 2
        '
        'LblObjectIdentifier
        '
        Me.LblObjectIdentifier.AutoSize = True
        Me.LblObjectIdentifier.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblObjectIdentifier.Location = New System.Drawing.Point(45, 63)
        Me.LblObjectIdentifier.Margin = New System.Windows.Forms.Padding(3)
        Me.LblObjectIdentifier.Name = "LblObjectIdentifier"
        Me.LblObjectIdentifier.Size = New System.Drawing.Size(148, 20)
        Me.LblObjectIdentifier.TabIndex = 3
        Me.LblObjectIdentifier.Text = "Object Identifier"
        Me.LblObjectIdentifier.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CmbObjectIdentifier
        '
        Me.CmbObjectIdentifier.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CmbObjectIdentifier.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbObjectIdentifier.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmbObjectIdentifier.FormattingEnabled = True
        Me.CmbObjectIdentifier.Location = New System.Drawing.Point(199, 62)
        Me.CmbObjectIdentifier.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.CmbObjectIdentifier.Name = "CmbObjectIdentifier"
        Me.CmbObjectIdentifier.Size = New System.Drawing.Size(150, 22)
        Me.CmbObjectIdentifier.TabIndex = 4
        '
        'TxtObjectIdentifierInstance
        '
        Me.TxtObjectIdentifierInstance.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtObjectIdentifierInstance.Location = New System.Drawing.Point(355, 63)
        Me.TxtObjectIdentifierInstance.MaxLength = 10
        Me.TxtObjectIdentifierInstance.Name = "TxtObjectIdentifierInstance"
        Me.TxtObjectIdentifierInstance.Size = New System.Drawing.Size(80, 20)
        Me.TxtObjectIdentifierInstance.TabIndex = 5
        '
        'tlpBottom
        '
        Me.tlpBottom.AutoSize = True
        Me.tlpBottom.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpBottom.ColumnCount = 3
        Me.TlpMain.SetColumnSpan(Me.tlpBottom, 5)
        Me.tlpBottom.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpBottom.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpBottom.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpBottom.Controls.Add(Me.btnCancel, 2, 0)
        Me.tlpBottom.Controls.Add(Me.btnOK, 1, 0)
        Me.tlpBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpBottom.Location = New System.Drawing.Point(2, 110)
        Me.tlpBottom.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tlpBottom.Name = "tlpBottom"
        Me.tlpBottom.RowCount = 1
        Me.tlpBottom.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpBottom.Size = New System.Drawing.Size(476, 37)
        Me.tlpBottom.TabIndex = 6
        '
        'btnCancel
        '
        Me.btnCancel.AutoSize = True
        Me.btnCancel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnCancel.BackColor = System.Drawing.SystemColors.ControlLight
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancel.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.Location = New System.Drawing.Point(384, 3)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnCancel.MinimumSize = New System.Drawing.Size(90, 30)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(90, 30)
        Me.btnCancel.TabIndex = 0
        Me.btnCancel.Tag = "Cancel"
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = False
        '
        'btnOK
        '
        Me.btnOK.AutoSize = True
        Me.btnOK.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnOK.BackColor = System.Drawing.SystemColors.ControlLight
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnOK.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.Location = New System.Drawing.Point(290, 3)
        Me.btnOK.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnOK.MinimumSize = New System.Drawing.Size(90, 30)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(90, 30)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Tag = "Select"
        Me.btnOK.Text = "Select && Close"
        Me.btnOK.UseVisualStyleBackColor = False
        '
        'ErrorProvider
        '
        Me.ErrorProvider.ContainerControl = Me
        '
        'FrmPeerReference
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(480, 150)
        Me.Controls.Add(Me.TlpMain)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmPeerReference"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Peer Reference"
        Me.TlpMain.ResumeLayout(False)
        Me.TlpMain.PerformLayout()
        Me.tlpBottom.ResumeLayout(False)
        Me.tlpBottom.PerformLayout()
        CType(Me.ErrorProvider, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TlpMain As TableLayoutPanel
    Friend WithEvents LblDevInstanceNumber As Label
    Friend WithEvents CmbDevInstanceNumber As ComboBox
    Friend WithEvents TxtDevInstanceNumber As TextBox
    Friend WithEvents LblObjectIdentifier As Label
    Friend WithEvents CmbObjectIdentifier As ComboBox
    Friend WithEvents TxtObjectIdentifierInstance As TextBox
    Friend WithEvents tlpBottom As TableLayoutPanel
    Friend WithEvents btnCancel As Button
    Friend WithEvents btnOK As Button
    Friend WithEvents ErrorProvider As ErrorProvider
End Class
