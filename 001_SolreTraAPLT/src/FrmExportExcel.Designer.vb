<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmExportExcel
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmExportExcel))
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
        Me.btnBrowse_Filename = New System.Windows.Forms.Button()
        Me.cmbType = New System.Windows.Forms.ComboBox()
        Me.lblType = New System.Windows.Forms.Label()
        Me.lblFilename = New System.Windows.Forms.Label()
        Me.tlpBottom = New System.Windows.Forms.TableLayoutPanel()
        Me.picResult = New System.Windows.Forms.PictureBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.lblResult = New System.Windows.Forms.Label()
        Me.txtFilename = New System.Windows.Forms.TextBox()
        Me.tlpProgress = New System.Windows.Forms.TableLayoutPanel()
        Me.lblProcessedRows = New System.Windows.Forms.Label()
        Me.pgbProgress = New System.Windows.Forms.ProgressBar()
        Me.lblProgress = New System.Windows.Forms.Label()
        Me.tlpOption = New System.Windows.Forms.TableLayoutPanel()
        Me.chkOpenExportedFile = New System.Windows.Forms.CheckBox()
        Me.SaveFileDialog = New System.Windows.Forms.SaveFileDialog()
        Me.tlpMain.SuspendLayout()
        Me.tlpBottom.SuspendLayout()
        CType(Me.picResult, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tlpProgress.SuspendLayout()
        Me.tlpOption.SuspendLayout()
        Me.SuspendLayout()
        '
        'tlpMain
        '
        Me.tlpMain.ColumnCount = 4
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.tlpMain.Controls.Add(Me.btnBrowse_Filename, 2, 3)
        Me.tlpMain.Controls.Add(Me.cmbType, 1, 1)
        Me.tlpMain.Controls.Add(Me.lblType, 1, 0)
        Me.tlpMain.Controls.Add(Me.lblFilename, 1, 2)
        Me.tlpMain.Controls.Add(Me.tlpBottom, 1, 7)
        Me.tlpMain.Controls.Add(Me.txtFilename, 1, 3)
        Me.tlpMain.Controls.Add(Me.tlpProgress, 1, 5)
        Me.tlpMain.Controls.Add(Me.tlpOption, 1, 4)
        Me.tlpMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMain.Location = New System.Drawing.Point(0, 0)
        Me.tlpMain.Name = "tlpMain"
        Me.tlpMain.RowCount = 9
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 6.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.tlpMain.Size = New System.Drawing.Size(644, 236)
        Me.tlpMain.TabIndex = 0
        '
        'btnBrowse_Filename
        '
        Me.btnBrowse_Filename.AutoEllipsis = True
        Me.btnBrowse_Filename.BackColor = System.Drawing.SystemColors.ControlLight
        Me.btnBrowse_Filename.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnBrowse_Filename.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnBrowse_Filename.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBrowse_Filename.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBrowse_Filename.Location = New System.Drawing.Point(602, 88)
        Me.btnBrowse_Filename.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnBrowse_Filename.Name = "btnBrowse_Filename"
        Me.btnBrowse_Filename.Size = New System.Drawing.Size(35, 21)
        Me.btnBrowse_Filename.TabIndex = 57
        Me.btnBrowse_Filename.Text = "..."
        Me.btnBrowse_Filename.UseVisualStyleBackColor = False
        '
        'cmbType
        '
        Me.tlpMain.SetColumnSpan(Me.cmbType, 2)
        Me.cmbType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbType.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbType.FormattingEnabled = True
        Me.cmbType.Location = New System.Drawing.Point(8, 31)
        Me.cmbType.MinimumSize = New System.Drawing.Size(300, 0)
        Me.cmbType.Name = "cmbType"
        Me.cmbType.Size = New System.Drawing.Size(628, 23)
        Me.cmbType.TabIndex = 3
        '
        'lblType
        '
        Me.lblType.AutoSize = True
        Me.tlpMain.SetColumnSpan(Me.lblType, 2)
        Me.lblType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblType.Location = New System.Drawing.Point(8, 3)
        Me.lblType.Margin = New System.Windows.Forms.Padding(3)
        Me.lblType.MinimumSize = New System.Drawing.Size(0, 22)
        Me.lblType.Name = "lblType"
        Me.lblType.Size = New System.Drawing.Size(628, 22)
        Me.lblType.TabIndex = 4
        Me.lblType.Text = "Export Type"
        Me.lblType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblFilename
        '
        Me.lblFilename.AutoSize = True
        Me.tlpMain.SetColumnSpan(Me.lblFilename, 2)
        Me.lblFilename.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblFilename.Location = New System.Drawing.Point(8, 60)
        Me.lblFilename.Margin = New System.Windows.Forms.Padding(3)
        Me.lblFilename.MinimumSize = New System.Drawing.Size(0, 22)
        Me.lblFilename.Name = "lblFilename"
        Me.lblFilename.Size = New System.Drawing.Size(628, 22)
        Me.lblFilename.TabIndex = 58
        Me.lblFilename.Text = "Enter the Excel filename to export"
        Me.lblFilename.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tlpBottom
        '
        Me.tlpBottom.AutoSize = True
        Me.tlpBottom.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpBottom.ColumnCount = 6
        Me.tlpMain.SetColumnSpan(Me.tlpBottom, 2)
        Me.tlpBottom.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpBottom.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpBottom.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpBottom.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpBottom.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpBottom.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpBottom.Controls.Add(Me.picResult, 1, 0)
        Me.tlpBottom.Controls.Add(Me.btnOK, 4, 0)
        Me.tlpBottom.Controls.Add(Me.btnCancel, 5, 0)
        Me.tlpBottom.Controls.Add(Me.lblResult, 2, 0)
        Me.tlpBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpBottom.Location = New System.Drawing.Point(5, 195)
        Me.tlpBottom.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpBottom.Name = "tlpBottom"
        Me.tlpBottom.RowCount = 1
        Me.tlpBottom.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpBottom.Size = New System.Drawing.Size(634, 36)
        Me.tlpBottom.TabIndex = 59
        '
        'picResult
        '
        Me.picResult.Image = My.Resources.Resources.Success2_24
        Me.picResult.Location = New System.Drawing.Point(87, 0)
        Me.picResult.Margin = New System.Windows.Forms.Padding(0)
        Me.picResult.Name = "picResult"
        Me.picResult.Size = New System.Drawing.Size(41, 36)
        Me.picResult.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picResult.TabIndex = 3
        Me.picResult.TabStop = False
        '
        'btnOK
        '
        Me.btnOK.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnOK.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnOK.Location = New System.Drawing.Point(444, 3)
        Me.btnOK.MinimumSize = New System.Drawing.Size(90, 0)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(90, 30)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "&Export"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancel.Location = New System.Drawing.Point(540, 3)
        Me.btnCancel.MinimumSize = New System.Drawing.Size(90, 0)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(91, 30)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "&Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'lblResult
        '
        Me.lblResult.AutoEllipsis = True
        Me.lblResult.AutoSize = True
        Me.lblResult.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblResult.Location = New System.Drawing.Point(131, 3)
        Me.lblResult.Margin = New System.Windows.Forms.Padding(3)
        Me.lblResult.Name = "lblResult"
        Me.lblResult.Size = New System.Drawing.Size(220, 30)
        Me.lblResult.TabIndex = 4
        Me.lblResult.Text = "Export process successfully completed!"
        Me.lblResult.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtFilename
        '
        Me.txtFilename.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtFilename.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtFilename.Location = New System.Drawing.Point(8, 88)
        Me.txtFilename.Name = "txtFilename"
        Me.txtFilename.Size = New System.Drawing.Size(589, 21)
        Me.txtFilename.TabIndex = 60
        '
        'tlpProgress
        '
        Me.tlpProgress.AutoSize = True
        Me.tlpProgress.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpProgress.ColumnCount = 3
        Me.tlpMain.SetColumnSpan(Me.tlpProgress, 2)
        Me.tlpProgress.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpProgress.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpProgress.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpProgress.Controls.Add(Me.lblProcessedRows, 0, 0)
        Me.tlpProgress.Controls.Add(Me.pgbProgress, 1, 0)
        Me.tlpProgress.Controls.Add(Me.lblProgress, 2, 0)
        Me.tlpProgress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpProgress.Location = New System.Drawing.Point(5, 163)
        Me.tlpProgress.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpProgress.Name = "tlpProgress"
        Me.tlpProgress.RowCount = 1
        Me.tlpProgress.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpProgress.Size = New System.Drawing.Size(634, 26)
        Me.tlpProgress.TabIndex = 61
        '
        'lblProcessedRows
        '
        Me.lblProcessedRows.AutoEllipsis = True
        Me.lblProcessedRows.AutoSize = True
        Me.lblProcessedRows.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblProcessedRows.Location = New System.Drawing.Point(3, 3)
        Me.lblProcessedRows.Margin = New System.Windows.Forms.Padding(3)
        Me.lblProcessedRows.Name = "lblProcessedRows"
        Me.lblProcessedRows.Size = New System.Drawing.Size(93, 20)
        Me.lblProcessedRows.TabIndex = 6
        Me.lblProcessedRows.Text = "Exported Rows:"
        Me.lblProcessedRows.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pgbProgress
        '
        Me.pgbProgress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pgbProgress.Location = New System.Drawing.Point(102, 3)
        Me.pgbProgress.Name = "pgbProgress"
        Me.pgbProgress.Size = New System.Drawing.Size(499, 20)
        Me.pgbProgress.TabIndex = 5
        '
        'lblProgress
        '
        Me.lblProgress.AutoEllipsis = True
        Me.lblProgress.AutoSize = True
        Me.lblProgress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblProgress.Location = New System.Drawing.Point(607, 3)
        Me.lblProgress.Margin = New System.Windows.Forms.Padding(3)
        Me.lblProgress.Name = "lblProgress"
        Me.lblProgress.Size = New System.Drawing.Size(24, 20)
        Me.lblProgress.TabIndex = 4
        Me.lblProgress.Text = "0/0"
        Me.lblProgress.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tlpOption
        '
        Me.tlpOption.AutoSize = True
        Me.tlpOption.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpOption.ColumnCount = 3
        Me.tlpMain.SetColumnSpan(Me.tlpOption, 2)
        Me.tlpOption.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpOption.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpOption.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpOption.Controls.Add(Me.chkOpenExportedFile, 1, 1)
        Me.tlpOption.Dock = System.Windows.Forms.DockStyle.Top
        Me.tlpOption.Location = New System.Drawing.Point(8, 115)
        Me.tlpOption.Name = "tlpOption"
        Me.tlpOption.RowCount = 2
        Me.tlpOption.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.tlpOption.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpOption.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpOption.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpOption.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpOption.Size = New System.Drawing.Size(628, 35)
        Me.tlpOption.TabIndex = 62
        '
        'chkOpenExportedFile
        '
        Me.chkOpenExportedFile.AutoSize = True
        Me.chkOpenExportedFile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkOpenExportedFile.Location = New System.Drawing.Point(241, 13)
        Me.chkOpenExportedFile.Name = "chkOpenExportedFile"
        Me.chkOpenExportedFile.Size = New System.Drawing.Size(146, 19)
        Me.chkOpenExportedFile.TabIndex = 2
        Me.chkOpenExportedFile.Text = "Open the exported file"
        Me.chkOpenExportedFile.UseVisualStyleBackColor = True
        Me.chkOpenExportedFile.Visible = False
        '
        'FrmExportExcel
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(644, 236)
        Me.Controls.Add(Me.tlpMain)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmExportExcel"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Export to Excel"
        Me.tlpMain.ResumeLayout(False)
        Me.tlpMain.PerformLayout()
        Me.tlpBottom.ResumeLayout(False)
        Me.tlpBottom.PerformLayout()
        CType(Me.picResult, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tlpProgress.ResumeLayout(False)
        Me.tlpProgress.PerformLayout()
        Me.tlpOption.ResumeLayout(False)
        Me.tlpOption.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents tlpMain As TableLayoutPanel
    Friend WithEvents btnBrowse_Filename As Button
    Friend WithEvents lblFilename As Label
    Friend WithEvents tlpBottom As TableLayoutPanel
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
    Friend WithEvents txtFilename As TextBox
    Friend WithEvents SaveFileDialog As SaveFileDialog
    Friend WithEvents tlpProgress As TableLayoutPanel
    Friend WithEvents pgbProgress As ProgressBar
    Friend WithEvents lblProgress As Label
    Friend WithEvents lblProcessedRows As Label
    Friend WithEvents picResult As PictureBox
    Friend WithEvents lblResult As Label
    Friend WithEvents tlpOption As TableLayoutPanel
    Friend WithEvents chkOpenExportedFile As CheckBox
    Friend WithEvents cmbType As ComboBox
    Friend WithEvents lblType As Label
End Class
