<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmHostDefinition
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
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpBottom = New System.Windows.Forms.TableLayoutPanel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.dgvMain = New System.Windows.Forms.DataGridView()
        Me.Host_BS = New System.Windows.Forms.BindingSource(Me.components)
        Me.RefData_DS = New SolreTra.APLT.RefData_DS()
        Me.DgvMain_ID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DgvMain_Description = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.NameIPAddressDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DgvMain_Port = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DgvMain_IsHTTP = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.tlpMain.SuspendLayout()
        Me.tlpBottom.SuspendLayout()
        CType(Me.dgvMain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Host_BS, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RefData_DS, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tlpMain
        '
        Me.tlpMain.ColumnCount = 1
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.Controls.Add(Me.tlpBottom, 0, 1)
        Me.tlpMain.Controls.Add(Me.dgvMain, 0, 0)
        Me.tlpMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMain.Location = New System.Drawing.Point(0, 0)
        Me.tlpMain.Name = "tlpMain"
        Me.tlpMain.RowCount = 2
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.Size = New System.Drawing.Size(800, 450)
        Me.tlpMain.TabIndex = 0
        '
        'tlpBottom
        '
        Me.tlpBottom.AutoSize = True
        Me.tlpBottom.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpBottom.ColumnCount = 3
        Me.tlpBottom.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpBottom.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpBottom.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpBottom.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpBottom.Controls.Add(Me.btnCancel, 2, 0)
        Me.tlpBottom.Controls.Add(Me.btnOK, 1, 0)
        Me.tlpBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpBottom.Location = New System.Drawing.Point(3, 411)
        Me.tlpBottom.Name = "tlpBottom"
        Me.tlpBottom.RowCount = 1
        Me.tlpBottom.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpBottom.Size = New System.Drawing.Size(794, 36)
        Me.tlpBottom.TabIndex = 3
        '
        'btnCancel
        '
        Me.btnCancel.AutoSize = True
        Me.btnCancel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnCancel.BackColor = System.Drawing.SystemColors.ControlLight
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancel.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.Location = New System.Drawing.Point(701, 3)
        Me.btnCancel.MinimumSize = New System.Drawing.Size(90, 30)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(90, 30)
        Me.btnCancel.TabIndex = 0
        Me.btnCancel.Tag = "Cancel"
        Me.btnCancel.Text = "&Cancel"
        Me.btnCancel.UseVisualStyleBackColor = False
        '
        'btnOK
        '
        Me.btnOK.AutoSize = True
        Me.btnOK.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnOK.BackColor = System.Drawing.SystemColors.ControlLight
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnOK.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.Location = New System.Drawing.Point(605, 3)
        Me.btnOK.MinimumSize = New System.Drawing.Size(90, 30)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(90, 30)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Tag = ""
        Me.btnOK.Text = "&OK"
        Me.btnOK.UseVisualStyleBackColor = False
        '
        'dgvMain
        '
        Me.dgvMain.AutoGenerateColumns = False
        Me.dgvMain.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvMain.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DgvMain_ID, Me.DgvMain_Description, Me.NameIPAddressDataGridViewTextBoxColumn, Me.DgvMain_Port, Me.DgvMain_IsHTTP})
        Me.dgvMain.DataSource = Me.Host_BS
        Me.dgvMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvMain.Location = New System.Drawing.Point(3, 3)
        Me.dgvMain.Name = "dgvMain"
        Me.dgvMain.RowHeadersWidth = 30
        Me.dgvMain.Size = New System.Drawing.Size(794, 402)
        Me.dgvMain.TabIndex = 4
        '
        'Host_BS
        '
        Me.Host_BS.DataMember = "tHost"
        Me.Host_BS.DataSource = Me.RefData_DS
        '
        'RefData_DS
        '
        Me.RefData_DS.DataSetName = "RefData_DS"
        Me.RefData_DS.SchemaSerializationMode = System.Data.SchemaSerializationMode.IncludeSchema
        '
        'DgvMain_ID
        '
        Me.DgvMain_ID.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DgvMain_ID.DataPropertyName = "ID"
        Me.DgvMain_ID.HeaderText = "ID"
        Me.DgvMain_ID.Name = "DgvMain_ID"
        Me.DgvMain_ID.Visible = False
        Me.DgvMain_ID.Width = 43
        '
        'DgvMain_Description
        '
        Me.DgvMain_Description.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DgvMain_Description.DataPropertyName = "Description"
        Me.DgvMain_Description.FillWeight = 60.0!
        Me.DgvMain_Description.HeaderText = "Description"
        Me.DgvMain_Description.Name = "DgvMain_Description"
        '
        'NameIPAddressDataGridViewTextBoxColumn
        '
        Me.NameIPAddressDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.NameIPAddressDataGridViewTextBoxColumn.DataPropertyName = "Name_IPAddress"
        Me.NameIPAddressDataGridViewTextBoxColumn.FillWeight = 40.0!
        Me.NameIPAddressDataGridViewTextBoxColumn.HeaderText = "Host Name / IP Address"
        Me.NameIPAddressDataGridViewTextBoxColumn.MinimumWidth = 200
        Me.NameIPAddressDataGridViewTextBoxColumn.Name = "NameIPAddressDataGridViewTextBoxColumn"
        '
        'DgvMain_Port
        '
        Me.DgvMain_Port.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DgvMain_Port.DataPropertyName = "Port"
        Me.DgvMain_Port.HeaderText = "Port"
        Me.DgvMain_Port.Name = "DgvMain_Port"
        Me.DgvMain_Port.Width = 51
        '
        'DgvMain_IsHTTP
        '
        Me.DgvMain_IsHTTP.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        Me.DgvMain_IsHTTP.DataPropertyName = "IsHTTP"
        Me.DgvMain_IsHTTP.HeaderText = "HTTP"
        Me.DgvMain_IsHTTP.Name = "DgvMain_IsHTTP"
        Me.DgvMain_IsHTTP.Width = 42
        '
        'FrmHostDefinition
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.Controls.Add(Me.tlpMain)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmHostDefinition"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Manage Host Name / IP Address List"
        Me.tlpMain.ResumeLayout(False)
        Me.tlpMain.PerformLayout()
        Me.tlpBottom.ResumeLayout(False)
        Me.tlpBottom.PerformLayout()
        CType(Me.dgvMain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Host_BS, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RefData_DS, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tlpMain As TableLayoutPanel
    Friend WithEvents tlpBottom As TableLayoutPanel
    Friend WithEvents btnCancel As Button
    Friend WithEvents btnOK As Button
    Friend WithEvents dgvMain As DataGridView
    Friend WithEvents RefData_DS As RefData_DS
    Friend WithEvents Host_BS As BindingSource
    Friend WithEvents DgvMain_ID As DataGridViewTextBoxColumn
    Friend WithEvents DgvMain_Description As DataGridViewTextBoxColumn
    Friend WithEvents NameIPAddressDataGridViewTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents DgvMain_Port As DataGridViewTextBoxColumn
    Friend WithEvents DgvMain_IsHTTP As DataGridViewCheckBoxColumn
End Class
