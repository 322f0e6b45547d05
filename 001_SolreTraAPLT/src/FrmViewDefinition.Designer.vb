Imports System.ComponentModel

Partial Class FrmViewDefinition
    Inherits System.Windows.Forms.Form

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.tlpBottom = New System.Windows.Forms.TableLayoutPanel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.tlpLeftPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.tsViewGrid = New System.Windows.Forms.ToolStrip()
        Me.tsbView_Add = New System.Windows.Forms.ToolStripButton()
        Me.tsbView_Delete = New System.Windows.Forms.ToolStripButton()
        Me.tssView_Sep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbView_Refresh = New System.Windows.Forms.ToolStripButton()
        Me.tsbView_Export = New System.Windows.Forms.ToolStripButton()
        Me.tsbView_Import = New System.Windows.Forms.ToolStripButton()
        Me.tssView_Sep2 = New System.Windows.Forms.ToolStripSeparator()
        Me.TsbView_ImpCCTAttrTemplate = New System.Windows.Forms.ToolStripButton()
        Me.dgvView = New System.Windows.Forms.DataGridView()
        Me.IDDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.NameDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.View_BS = New System.Windows.Forms.BindingSource(Me.components)
        Me.RefData_DS = New SolreTra.APLT.RefData_DS()
        Me.tabMain = New System.Windows.Forms.TabControl()
        Me.tbpProp = New System.Windows.Forms.TabPage()
        Me.tlpViewProp = New System.Windows.Forms.TableLayoutPanel()
        Me.lblView_ID = New System.Windows.Forms.Label()
        Me.txtView_ID = New System.Windows.Forms.TextBox()
        Me.lblView_Name = New System.Windows.Forms.Label()
        Me.txtView_Name = New System.Windows.Forms.TextBox()
        Me.lblView_IsActive = New System.Windows.Forms.Label()
        Me.chkView_IsActive = New System.Windows.Forms.CheckBox()
        Me.lblSortOrder = New System.Windows.Forms.Label()
        Me.txtView_SortOrder = New System.Windows.Forms.TextBox()
        Me.tsViewProp = New System.Windows.Forms.ToolStrip()
        Me.tsbView_Edit = New System.Windows.Forms.ToolStripButton()
        Me.tssViewProp_Sep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbView_Cancel = New System.Windows.Forms.ToolStripButton()
        Me.tsbView_Save = New System.Windows.Forms.ToolStripButton()
        Me.tbpColumnDef = New System.Windows.Forms.TabPage()
        Me.tlpViewColumn = New System.Windows.Forms.TableLayoutPanel()
        Me.tsViewCol = New System.Windows.Forms.ToolStrip()
        Me.tsbViewCol_Add = New System.Windows.Forms.ToolStripButton()
        Me.tsbViewCol_Delete = New System.Windows.Forms.ToolStripButton()
        Me.tsbViewCol_Edit = New System.Windows.Forms.ToolStripButton()
        Me.tssViewCol_Sep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbViewCOl_Cancel = New System.Windows.Forms.ToolStripButton()
        Me.tsbViewCol_Save = New System.Windows.Forms.ToolStripButton()
        Me.tssViewCol_Sep2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbViewCol_Refresh = New System.Windows.Forms.ToolStripButton()
        Me.tsdViewCol_Export = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tsmViewCol_ExportAttrTemplateMAP = New System.Windows.Forms.ToolStripMenuItem()
        Me.splViewColumn = New System.Windows.Forms.SplitContainer()
        Me.dgvViewCol = New System.Windows.Forms.DataGridView()
        Me.IDDataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ViewIDDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DisplayLabelDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.AttributeName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ObjectReferenceDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvViewCol_PropertyDisplayName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PropertyIDDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvViewCol_DataType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DefaultValueDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SortOrderDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ViewColumn_BS = New System.Windows.Forms.BindingSource(Me.components)
        Me.tlpViewColumnProp = New System.Windows.Forms.TableLayoutPanel()
        Me.txtViewCol_HighLimitValue = New System.Windows.Forms.TextBox()
        Me.lblViewCol_HighLimitValue = New System.Windows.Forms.Label()
        Me.lblViewCol_ID = New System.Windows.Forms.Label()
        Me.txtViewCol_LowLimitValue = New System.Windows.Forms.TextBox()
        Me.txtViewCol_ID = New System.Windows.Forms.TextBox()
        Me.lblViewCol_DisplayLabel = New System.Windows.Forms.Label()
        Me.txtViewCol_DisplayLabel = New System.Windows.Forms.TextBox()
        Me.lblViewCol_PropertyID = New System.Windows.Forms.Label()
        Me.lblViewCol_DataType_EID = New System.Windows.Forms.Label()
        Me.lblViewCol_LowLimitValue = New System.Windows.Forms.Label()
        Me.lblViewCol_MaxLenght = New System.Windows.Forms.Label()
        Me.txtViewCol_MaxLength = New System.Windows.Forms.TextBox()
        Me.lblViewCol_DefaultValue = New System.Windows.Forms.Label()
        Me.txtViewCol_DefaultValue = New System.Windows.Forms.TextBox()
        Me.lblViewCol_SortOrder = New System.Windows.Forms.Label()
        Me.txtViewCol_SortOrder = New System.Windows.Forms.TextBox()
        Me.lblViewCol_AttributeName = New System.Windows.Forms.Label()
        Me.txtViewCol_AttributeName = New System.Windows.Forms.TextBox()
        Me.txtViewCol_DataType = New System.Windows.Forms.TextBox()
        Me.btnAttributeName_Browse = New System.Windows.Forms.Button()
        Me.txtViewCol_Property = New System.Windows.Forms.TextBox()
        Me.cmbViewCol_PropertyID = New System.Windows.Forms.ComboBox()
        Me.txtViewCol_PropertyID = New System.Windows.Forms.TextBox()
        Me.txtViewCol_PropertyEnumSet_ID = New System.Windows.Forms.TextBox()
        Me.tmrSetViewFocus = New System.Windows.Forms.Timer(Me.components)
        Me.tmrSetViewColFocus = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.ErrorProvider = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.SaveFileDialog = New System.Windows.Forms.SaveFileDialog()
        Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.tlpMain.SuspendLayout()
        Me.tlpBottom.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.tlpLeftPanel.SuspendLayout()
        Me.tsViewGrid.SuspendLayout()
        CType(Me.dgvView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.View_BS, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RefData_DS, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabMain.SuspendLayout()
        Me.tbpProp.SuspendLayout()
        Me.tlpViewProp.SuspendLayout()
        Me.tsViewProp.SuspendLayout()
        Me.tbpColumnDef.SuspendLayout()
        Me.tlpViewColumn.SuspendLayout()
        Me.tsViewCol.SuspendLayout()
        CType(Me.splViewColumn, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splViewColumn.Panel1.SuspendLayout()
        Me.splViewColumn.Panel2.SuspendLayout()
        Me.splViewColumn.SuspendLayout()
        CType(Me.dgvViewCol, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ViewColumn_BS, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tlpViewColumnProp.SuspendLayout()
        CType(Me.ErrorProvider, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tlpMain
        '
        Me.tlpMain.ColumnCount = 2
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.tlpMain.Controls.Add(Me.lblTitle, 0, 0)
        Me.tlpMain.Controls.Add(Me.tlpBottom, 0, 2)
        Me.tlpMain.Controls.Add(Me.SplitContainer1, 0, 1)
        Me.tlpMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMain.Location = New System.Drawing.Point(0, 0)
        Me.tlpMain.Name = "tlpMain"
        Me.tlpMain.RowCount = 4
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.tlpMain.Size = New System.Drawing.Size(817, 643)
        Me.tlpMain.TabIndex = 0
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.BackColor = System.Drawing.Color.Navy
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitle.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.White
        Me.lblTitle.Location = New System.Drawing.Point(3, 3)
        Me.lblTitle.Margin = New System.Windows.Forms.Padding(3)
        Me.lblTitle.MinimumSize = New System.Drawing.Size(0, 29)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(806, 29)
        Me.lblTitle.TabIndex = 3
        Me.lblTitle.Text = "View Definition"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tlpBottom
        '
        Me.tlpBottom.AutoSize = True
        Me.tlpBottom.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpBottom.ColumnCount = 3
        Me.tlpBottom.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpBottom.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.tlpBottom.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.tlpBottom.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpBottom.Controls.Add(Me.btnCancel, 2, 0)
        Me.tlpBottom.Controls.Add(Me.btnOK, 1, 0)
        Me.tlpBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpBottom.Location = New System.Drawing.Point(3, 599)
        Me.tlpBottom.Name = "tlpBottom"
        Me.tlpBottom.RowCount = 1
        Me.tlpBottom.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tlpBottom.Size = New System.Drawing.Size(806, 36)
        Me.tlpBottom.TabIndex = 2
        '
        'btnCancel
        '
        Me.btnCancel.AutoSize = True
        Me.btnCancel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnCancel.BackColor = System.Drawing.SystemColors.ControlLight
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancel.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.Location = New System.Drawing.Point(713, 3)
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
        Me.btnOK.Location = New System.Drawing.Point(614, 3)
        Me.btnOK.MinimumSize = New System.Drawing.Size(90, 30)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(93, 30)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Tag = ""
        Me.btnOK.Text = "&Save && Close"
        Me.btnOK.UseVisualStyleBackColor = False
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(3, 38)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.tlpLeftPanel)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.tabMain)
        Me.SplitContainer1.Size = New System.Drawing.Size(806, 555)
        Me.SplitContainer1.SplitterDistance = 260
        Me.SplitContainer1.TabIndex = 0
        '
        'tlpLeftPanel
        '
        Me.tlpLeftPanel.ColumnCount = 1
        Me.tlpLeftPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpLeftPanel.Controls.Add(Me.tsViewGrid, 0, 0)
        Me.tlpLeftPanel.Controls.Add(Me.dgvView, 0, 1)
        Me.tlpLeftPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpLeftPanel.Location = New System.Drawing.Point(0, 0)
        Me.tlpLeftPanel.Name = "tlpLeftPanel"
        Me.tlpLeftPanel.RowCount = 2
        Me.tlpLeftPanel.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tlpLeftPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpLeftPanel.Size = New System.Drawing.Size(260, 555)
        Me.tlpLeftPanel.TabIndex = 0
        '
        'tsViewGrid
        '
        Me.tsViewGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tsViewGrid.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsViewGrid.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbView_Add, Me.tsbView_Delete, Me.tssView_Sep1, Me.tsbView_Refresh, Me.tsbView_Export, Me.tsbView_Import, Me.tssView_Sep2, Me.TsbView_ImpCCTAttrTemplate})
        Me.tsViewGrid.Location = New System.Drawing.Point(0, 0)
        Me.tsViewGrid.Name = "tsViewGrid"
        Me.tsViewGrid.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tsViewGrid.Size = New System.Drawing.Size(260, 25)
        Me.tsViewGrid.TabIndex = 0
        Me.tsViewGrid.Text = "ToolStrip1"
        '
        'tsbView_Add
        '
        Me.tsbView_Add.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbView_Add.Image = My.Resources.Resources.Add_16x
        Me.tsbView_Add.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbView_Add.Name = "tsbView_Add"
        Me.tsbView_Add.Size = New System.Drawing.Size(23, 22)
        Me.tsbView_Add.Text = "Add a new view"
        '
        'tsbView_Delete
        '
        Me.tsbView_Delete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbView_Delete.Image = My.Resources.Resources.Delete_16x
        Me.tsbView_Delete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbView_Delete.Name = "tsbView_Delete"
        Me.tsbView_Delete.Size = New System.Drawing.Size(23, 22)
        Me.tsbView_Delete.Text = "Delete the selected view"
        '
        'tssView_Sep1
        '
        Me.tssView_Sep1.Name = "tssView_Sep1"
        Me.tssView_Sep1.Size = New System.Drawing.Size(6, 25)
        '
        'tsbView_Refresh
        '
        Me.tsbView_Refresh.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbView_Refresh.Image = My.Resources.Resources.Refresh_16x
        Me.tsbView_Refresh.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbView_Refresh.Name = "tsbView_Refresh"
        Me.tsbView_Refresh.Size = New System.Drawing.Size(23, 22)
        Me.tsbView_Refresh.Text = "Refresh the grid"
        '
        'tsbView_Export
        '
        Me.tsbView_Export.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbView_Export.Image = My.Resources.Resources.Export_16ICO
        Me.tsbView_Export.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbView_Export.Name = "tsbView_Export"
        Me.tsbView_Export.Size = New System.Drawing.Size(23, 22)
        Me.tsbView_Export.Text = "Export Custom View(s)"
        '
        'tsbView_Import
        '
        Me.tsbView_Import.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbView_Import.Image = My.Resources.Resources.Import_16ICO
        Me.tsbView_Import.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbView_Import.Name = "tsbView_Import"
        Me.tsbView_Import.Size = New System.Drawing.Size(23, 22)
        Me.tsbView_Import.Text = "Import Custom View(s)"
        '
        'tssView_Sep2
        '
        Me.tssView_Sep2.Name = "tssView_Sep2"
        Me.tssView_Sep2.Size = New System.Drawing.Size(6, 25)
        '
        'TsbView_ImpCCTAttrTemplate
        '
        Me.TsbView_ImpCCTAttrTemplate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TsbView_ImpCCTAttrTemplate.Image = My.Resources.Resources.ImportCCTTemplate_16ICO
        Me.TsbView_ImpCCTAttrTemplate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TsbView_ImpCCTAttrTemplate.Name = "TsbView_ImpCCTAttrTemplate"
        Me.TsbView_ImpCCTAttrTemplate.Size = New System.Drawing.Size(23, 22)
        Me.TsbView_ImpCCTAttrTemplate.Text = "Import CCT Attribute Template"
        '
        'dgvView
        '
        Me.dgvView.AllowUserToAddRows = False
        Me.dgvView.AllowUserToResizeRows = False
        Me.dgvView.AutoGenerateColumns = False
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvView.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle5
        Me.dgvView.ColumnHeadersHeight = 25
        Me.dgvView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.IDDataGridViewTextBoxColumn, Me.NameDataGridViewTextBoxColumn})
        Me.dgvView.DataSource = Me.View_BS
        Me.dgvView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvView.EnableHeadersVisualStyles = False
        Me.dgvView.Location = New System.Drawing.Point(3, 28)
        Me.dgvView.Name = "dgvView"
        Me.dgvView.RowHeadersWidth = 30
        Me.dgvView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvView.Size = New System.Drawing.Size(254, 524)
        Me.dgvView.TabIndex = 1
        '
        'IDDataGridViewTextBoxColumn
        '
        Me.IDDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.IDDataGridViewTextBoxColumn.DataPropertyName = "ID"
        Me.IDDataGridViewTextBoxColumn.HeaderText = "ID"
        Me.IDDataGridViewTextBoxColumn.Name = "IDDataGridViewTextBoxColumn"
        Me.IDDataGridViewTextBoxColumn.Width = 43
        '
        'NameDataGridViewTextBoxColumn
        '
        Me.NameDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.NameDataGridViewTextBoxColumn.DataPropertyName = "Name"
        Me.NameDataGridViewTextBoxColumn.HeaderText = "Name"
        Me.NameDataGridViewTextBoxColumn.MinimumWidth = 140
        Me.NameDataGridViewTextBoxColumn.Name = "NameDataGridViewTextBoxColumn"
        '
        'View_BS
        '
        Me.View_BS.DataMember = "tView"
        Me.View_BS.DataSource = Me.RefData_DS
        '
        'RefData_DS
        '
        Me.RefData_DS.DataSetName = "RefData_DS"
        Me.RefData_DS.SchemaSerializationMode = System.Data.SchemaSerializationMode.IncludeSchema
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.tbpProp)
        Me.tabMain.Controls.Add(Me.tbpColumnDef)
        Me.tabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabMain.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabMain.Location = New System.Drawing.Point(0, 0)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.Size = New System.Drawing.Size(542, 555)
        Me.tabMain.TabIndex = 0
        '
        'tbpProp
        '
        Me.tbpProp.BackColor = System.Drawing.SystemColors.Control
        Me.tbpProp.Controls.Add(Me.tlpViewProp)
        Me.tbpProp.Location = New System.Drawing.Point(4, 24)
        Me.tbpProp.Name = "tbpProp"
        Me.tbpProp.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpProp.Size = New System.Drawing.Size(534, 527)
        Me.tbpProp.TabIndex = 0
        Me.tbpProp.Text = "Properties"
        '
        'tlpViewProp
        '
        Me.tlpViewProp.AutoSize = True
        Me.tlpViewProp.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpViewProp.ColumnCount = 3
        Me.tlpViewProp.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.tlpViewProp.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpViewProp.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpViewProp.Controls.Add(Me.lblView_ID, 0, 1)
        Me.tlpViewProp.Controls.Add(Me.txtView_ID, 1, 1)
        Me.tlpViewProp.Controls.Add(Me.lblView_Name, 0, 2)
        Me.tlpViewProp.Controls.Add(Me.txtView_Name, 1, 2)
        Me.tlpViewProp.Controls.Add(Me.lblView_IsActive, 0, 3)
        Me.tlpViewProp.Controls.Add(Me.chkView_IsActive, 1, 3)
        Me.tlpViewProp.Controls.Add(Me.lblSortOrder, 0, 4)
        Me.tlpViewProp.Controls.Add(Me.txtView_SortOrder, 1, 4)
        Me.tlpViewProp.Controls.Add(Me.tsViewProp, 0, 0)
        Me.tlpViewProp.Dock = System.Windows.Forms.DockStyle.Top
        Me.tlpViewProp.Location = New System.Drawing.Point(3, 3)
        Me.tlpViewProp.Name = "tlpViewProp"
        Me.tlpViewProp.RowCount = 5
        Me.tlpViewProp.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tlpViewProp.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tlpViewProp.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tlpViewProp.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tlpViewProp.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tlpViewProp.Size = New System.Drawing.Size(528, 132)
        Me.tlpViewProp.TabIndex = 0
        '
        'lblView_ID
        '
        Me.lblView_ID.AutoSize = True
        Me.lblView_ID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblView_ID.Location = New System.Drawing.Point(3, 28)
        Me.lblView_ID.Margin = New System.Windows.Forms.Padding(3)
        Me.lblView_ID.MinimumSize = New System.Drawing.Size(90, 0)
        Me.lblView_ID.Name = "lblView_ID"
        Me.lblView_ID.Size = New System.Drawing.Size(90, 21)
        Me.lblView_ID.TabIndex = 0
        Me.lblView_ID.Text = "ID"
        Me.lblView_ID.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtView_ID
        '
        Me.txtView_ID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtView_ID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtView_ID.Location = New System.Drawing.Point(99, 28)
        Me.txtView_ID.Name = "txtView_ID"
        Me.txtView_ID.ReadOnly = True
        Me.txtView_ID.Size = New System.Drawing.Size(406, 21)
        Me.txtView_ID.TabIndex = 1
        '
        'lblView_Name
        '
        Me.lblView_Name.AutoSize = True
        Me.lblView_Name.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblView_Name.Location = New System.Drawing.Point(3, 55)
        Me.lblView_Name.Margin = New System.Windows.Forms.Padding(3)
        Me.lblView_Name.Name = "lblView_Name"
        Me.lblView_Name.Size = New System.Drawing.Size(90, 21)
        Me.lblView_Name.TabIndex = 2
        Me.lblView_Name.Text = "Name"
        Me.lblView_Name.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtView_Name
        '
        Me.txtView_Name.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtView_Name.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtView_Name.Location = New System.Drawing.Point(99, 55)
        Me.txtView_Name.MaxLength = 50
        Me.txtView_Name.Name = "txtView_Name"
        Me.txtView_Name.Size = New System.Drawing.Size(406, 21)
        Me.txtView_Name.TabIndex = 3
        '
        'lblView_IsActive
        '
        Me.lblView_IsActive.AutoSize = True
        Me.lblView_IsActive.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblView_IsActive.Location = New System.Drawing.Point(3, 82)
        Me.lblView_IsActive.Margin = New System.Windows.Forms.Padding(3)
        Me.lblView_IsActive.Name = "lblView_IsActive"
        Me.lblView_IsActive.Size = New System.Drawing.Size(90, 20)
        Me.lblView_IsActive.TabIndex = 4
        Me.lblView_IsActive.Text = "Is Active"
        Me.lblView_IsActive.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkView_IsActive
        '
        Me.chkView_IsActive.AutoSize = True
        Me.chkView_IsActive.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkView_IsActive.Location = New System.Drawing.Point(99, 82)
        Me.chkView_IsActive.MinimumSize = New System.Drawing.Size(0, 20)
        Me.chkView_IsActive.Name = "chkView_IsActive"
        Me.chkView_IsActive.Size = New System.Drawing.Size(406, 20)
        Me.chkView_IsActive.TabIndex = 5
        Me.chkView_IsActive.UseVisualStyleBackColor = True
        '
        'lblSortOrder
        '
        Me.lblSortOrder.AutoSize = True
        Me.lblSortOrder.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblSortOrder.Location = New System.Drawing.Point(3, 108)
        Me.lblSortOrder.Margin = New System.Windows.Forms.Padding(3)
        Me.lblSortOrder.Name = "lblSortOrder"
        Me.lblSortOrder.Size = New System.Drawing.Size(90, 21)
        Me.lblSortOrder.TabIndex = 6
        Me.lblSortOrder.Text = "SortOrder"
        Me.lblSortOrder.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtView_SortOrder
        '
        Me.txtView_SortOrder.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtView_SortOrder.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtView_SortOrder.Location = New System.Drawing.Point(99, 108)
        Me.txtView_SortOrder.MaxLength = 11
        Me.txtView_SortOrder.Name = "txtView_SortOrder"
        Me.txtView_SortOrder.Size = New System.Drawing.Size(406, 21)
        Me.txtView_SortOrder.TabIndex = 7
        '
        'tsViewProp
        '
        Me.tlpViewProp.SetColumnSpan(Me.tsViewProp, 3)
        Me.tsViewProp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tsViewProp.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsViewProp.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbView_Edit, Me.tssViewProp_Sep1, Me.tsbView_Cancel, Me.tsbView_Save})
        Me.tsViewProp.Location = New System.Drawing.Point(0, 0)
        Me.tsViewProp.Name = "tsViewProp"
        Me.tsViewProp.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tsViewProp.Size = New System.Drawing.Size(528, 25)
        Me.tsViewProp.TabIndex = 8
        Me.tsViewProp.Text = "ToolStrip1"
        '
        'tsbView_Edit
        '
        Me.tsbView_Edit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbView_Edit.Image = My.Resources.Resources.Edit_16x
        Me.tsbView_Edit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbView_Edit.Name = "tsbView_Edit"
        Me.tsbView_Edit.Size = New System.Drawing.Size(23, 22)
        Me.tsbView_Edit.Text = "Edit the selected view"
        '
        'tssViewProp_Sep1
        '
        Me.tssViewProp_Sep1.Name = "tssViewProp_Sep1"
        Me.tssViewProp_Sep1.Size = New System.Drawing.Size(6, 25)
        '
        'tsbView_Cancel
        '
        Me.tsbView_Cancel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbView_Cancel.Image = My.Resources.Resources.Undo_16x
        Me.tsbView_Cancel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbView_Cancel.Name = "tsbView_Cancel"
        Me.tsbView_Cancel.Size = New System.Drawing.Size(23, 22)
        Me.tsbView_Cancel.Text = "Cancel the change(s)"
        '
        'tsbView_Save
        '
        Me.tsbView_Save.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbView_Save.Image = My.Resources.Resources.Save_16x
        Me.tsbView_Save.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbView_Save.Name = "tsbView_Save"
        Me.tsbView_Save.Size = New System.Drawing.Size(23, 22)
        Me.tsbView_Save.Text = "Save the change(s)"
        '
        'tbpColumnDef
        '
        Me.tbpColumnDef.BackColor = System.Drawing.SystemColors.Control
        Me.tbpColumnDef.Controls.Add(Me.tlpViewColumn)
        Me.tbpColumnDef.Location = New System.Drawing.Point(4, 24)
        Me.tbpColumnDef.Name = "tbpColumnDef"
        Me.tbpColumnDef.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpColumnDef.Size = New System.Drawing.Size(534, 527)
        Me.tbpColumnDef.TabIndex = 1
        Me.tbpColumnDef.Text = "Columns Definition"
        '
        'tlpViewColumn
        '
        Me.tlpViewColumn.ColumnCount = 1
        Me.tlpViewColumn.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpViewColumn.Controls.Add(Me.tsViewCol, 0, 0)
        Me.tlpViewColumn.Controls.Add(Me.splViewColumn, 0, 1)
        Me.tlpViewColumn.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpViewColumn.Location = New System.Drawing.Point(3, 3)
        Me.tlpViewColumn.Name = "tlpViewColumn"
        Me.tlpViewColumn.RowCount = 2
        Me.tlpViewColumn.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tlpViewColumn.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpViewColumn.Size = New System.Drawing.Size(528, 521)
        Me.tlpViewColumn.TabIndex = 0
        '
        'tsViewCol
        '
        Me.tsViewCol.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tsViewCol.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsViewCol.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbViewCol_Add, Me.tsbViewCol_Delete, Me.tsbViewCol_Edit, Me.tssViewCol_Sep1, Me.tsbViewCOl_Cancel, Me.tsbViewCol_Save, Me.tssViewCol_Sep2, Me.tsbViewCol_Refresh, Me.tsdViewCol_Export})
        Me.tsViewCol.Location = New System.Drawing.Point(0, 0)
        Me.tsViewCol.Name = "tsViewCol"
        Me.tsViewCol.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tsViewCol.Size = New System.Drawing.Size(528, 25)
        Me.tsViewCol.TabIndex = 0
        Me.tsViewCol.Text = "ToolStrip1"
        '
        'tsbViewCol_Add
        '
        Me.tsbViewCol_Add.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbViewCol_Add.Image = My.Resources.Resources.Add_16x
        Me.tsbViewCol_Add.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbViewCol_Add.Name = "tsbViewCol_Add"
        Me.tsbViewCol_Add.Size = New System.Drawing.Size(23, 22)
        Me.tsbViewCol_Add.Text = "Add a new column"
        '
        'tsbViewCol_Delete
        '
        Me.tsbViewCol_Delete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbViewCol_Delete.Image = My.Resources.Resources.Delete_16x
        Me.tsbViewCol_Delete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbViewCol_Delete.Name = "tsbViewCol_Delete"
        Me.tsbViewCol_Delete.Size = New System.Drawing.Size(23, 22)
        Me.tsbViewCol_Delete.Text = "Delete the selected column(s)"
        '
        'tsbViewCol_Edit
        '
        Me.tsbViewCol_Edit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbViewCol_Edit.Image = My.Resources.Resources.Edit_16x
        Me.tsbViewCol_Edit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbViewCol_Edit.Name = "tsbViewCol_Edit"
        Me.tsbViewCol_Edit.Size = New System.Drawing.Size(23, 22)
        Me.tsbViewCol_Edit.Text = "Edit the selected column"
        '
        'tssViewCol_Sep1
        '
        Me.tssViewCol_Sep1.Name = "tssViewCol_Sep1"
        Me.tssViewCol_Sep1.Size = New System.Drawing.Size(6, 25)
        '
        'tsbViewCOl_Cancel
        '
        Me.tsbViewCOl_Cancel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbViewCOl_Cancel.Image = My.Resources.Resources.Undo_16x
        Me.tsbViewCOl_Cancel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbViewCOl_Cancel.Name = "tsbViewCOl_Cancel"
        Me.tsbViewCOl_Cancel.Size = New System.Drawing.Size(23, 22)
        Me.tsbViewCOl_Cancel.Text = "Cancel the change(s)"
        '
        'tsbViewCol_Save
        '
        Me.tsbViewCol_Save.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbViewCol_Save.Image = My.Resources.Resources.Save_16x
        Me.tsbViewCol_Save.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbViewCol_Save.Name = "tsbViewCol_Save"
        Me.tsbViewCol_Save.Size = New System.Drawing.Size(23, 22)
        Me.tsbViewCol_Save.Text = "Save the change(s)"
        '
        'tssViewCol_Sep2
        '
        Me.tssViewCol_Sep2.Name = "tssViewCol_Sep2"
        Me.tssViewCol_Sep2.Size = New System.Drawing.Size(6, 25)
        '
        'tsbViewCol_Refresh
        '
        Me.tsbViewCol_Refresh.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbViewCol_Refresh.Image = My.Resources.Resources.Refresh_16x
        Me.tsbViewCol_Refresh.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbViewCol_Refresh.Name = "tsbViewCol_Refresh"
        Me.tsbViewCol_Refresh.Size = New System.Drawing.Size(23, 22)
        Me.tsbViewCol_Refresh.Text = "Reload the grid"
        '
        'tsdViewCol_Export
        '
        Me.tsdViewCol_Export.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsdViewCol_Export.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmViewCol_ExportAttrTemplateMAP})
        Me.tsdViewCol_Export.Image = My.Resources.Resources.Export_16ICO
        Me.tsdViewCol_Export.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsdViewCol_Export.Name = "tsdViewCol_Export"
        Me.tsdViewCol_Export.Size = New System.Drawing.Size(29, 22)
        Me.tsdViewCol_Export.Text = "Export"
        '
        'tsmViewCol_ExportAttrTemplateMAP
        '
        Me.tsmViewCol_ExportAttrTemplateMAP.Name = "tsmViewCol_ExportAttrTemplateMAP"
        Me.tsmViewCol_ExportAttrTemplateMAP.Size = New System.Drawing.Size(209, 22)
        Me.tsmViewCol_ExportAttrTemplateMAP.Text = "Attribute Template (MAP)"
        '
        'splViewColumn
        '
        Me.splViewColumn.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splViewColumn.Location = New System.Drawing.Point(3, 28)
        Me.splViewColumn.Name = "splViewColumn"
        Me.splViewColumn.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'splViewColumn.Panel1
        '
        Me.splViewColumn.Panel1.Controls.Add(Me.dgvViewCol)
        '
        'splViewColumn.Panel2
        '
        Me.splViewColumn.Panel2.AutoScroll = True
        Me.splViewColumn.Panel2.Controls.Add(Me.tlpViewColumnProp)
        Me.splViewColumn.Size = New System.Drawing.Size(522, 490)
        Me.splViewColumn.SplitterDistance = 157
        Me.splViewColumn.TabIndex = 1
        '
        'dgvViewCol
        '
        Me.dgvViewCol.AllowUserToAddRows = False
        Me.dgvViewCol.AllowUserToResizeRows = False
        Me.dgvViewCol.AutoGenerateColumns = False
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvViewCol.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle6
        Me.dgvViewCol.ColumnHeadersHeight = 25
        Me.dgvViewCol.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.IDDataGridViewTextBoxColumn1, Me.ViewIDDataGridViewTextBoxColumn, Me.DisplayLabelDataGridViewTextBoxColumn, Me.AttributeName, Me.ObjectReferenceDataGridViewTextBoxColumn, Me.dgvViewCol_PropertyDisplayName, Me.PropertyIDDataGridViewTextBoxColumn, Me.dgvViewCol_DataType, Me.DefaultValueDataGridViewTextBoxColumn, Me.SortOrderDataGridViewTextBoxColumn})
        Me.dgvViewCol.DataSource = Me.ViewColumn_BS
        Me.dgvViewCol.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvViewCol.EnableHeadersVisualStyles = False
        Me.dgvViewCol.Location = New System.Drawing.Point(0, 0)
        Me.dgvViewCol.Name = "dgvViewCol"
        Me.dgvViewCol.RowHeadersWidth = 30
        Me.dgvViewCol.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvViewCol.Size = New System.Drawing.Size(522, 157)
        Me.dgvViewCol.TabIndex = 0
        '
        'IDDataGridViewTextBoxColumn1
        '
        Me.IDDataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.IDDataGridViewTextBoxColumn1.DataPropertyName = "ID"
        Me.IDDataGridViewTextBoxColumn1.HeaderText = "ID"
        Me.IDDataGridViewTextBoxColumn1.Name = "IDDataGridViewTextBoxColumn1"
        Me.IDDataGridViewTextBoxColumn1.Width = 43
        '
        'ViewIDDataGridViewTextBoxColumn
        '
        Me.ViewIDDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ViewIDDataGridViewTextBoxColumn.DataPropertyName = "View_ID"
        Me.ViewIDDataGridViewTextBoxColumn.HeaderText = "View_ID"
        Me.ViewIDDataGridViewTextBoxColumn.Name = "ViewIDDataGridViewTextBoxColumn"
        Me.ViewIDDataGridViewTextBoxColumn.Visible = False
        Me.ViewIDDataGridViewTextBoxColumn.Width = 70
        '
        'DisplayLabelDataGridViewTextBoxColumn
        '
        Me.DisplayLabelDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DisplayLabelDataGridViewTextBoxColumn.DataPropertyName = "DisplayLabel"
        Me.DisplayLabelDataGridViewTextBoxColumn.HeaderText = "Column Title"
        Me.DisplayLabelDataGridViewTextBoxColumn.Name = "DisplayLabelDataGridViewTextBoxColumn"
        '
        'AttributeName
        '
        Me.AttributeName.DataPropertyName = "AttributeName"
        Me.AttributeName.HeaderText = "BACoid"
        Me.AttributeName.Name = "AttributeName"
        '
        'ObjectReferenceDataGridViewTextBoxColumn
        '
        Me.ObjectReferenceDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ObjectReferenceDataGridViewTextBoxColumn.DataPropertyName = "ObjectReference"
        Me.ObjectReferenceDataGridViewTextBoxColumn.HeaderText = "Object Reference"
        Me.ObjectReferenceDataGridViewTextBoxColumn.Name = "ObjectReferenceDataGridViewTextBoxColumn"
        Me.ObjectReferenceDataGridViewTextBoxColumn.Visible = False
        Me.ObjectReferenceDataGridViewTextBoxColumn.Width = 110
        '
        'dgvViewCol_PropertyDisplayName
        '
        Me.dgvViewCol_PropertyDisplayName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.dgvViewCol_PropertyDisplayName.DataPropertyName = "PropertyDisplayName"
        Me.dgvViewCol_PropertyDisplayName.HeaderText = "Property"
        Me.dgvViewCol_PropertyDisplayName.Name = "dgvViewCol_PropertyDisplayName"
        Me.dgvViewCol_PropertyDisplayName.Width = 77
        '
        'PropertyIDDataGridViewTextBoxColumn
        '
        Me.PropertyIDDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.PropertyIDDataGridViewTextBoxColumn.DataPropertyName = "PropertyID"
        Me.PropertyIDDataGridViewTextBoxColumn.HeaderText = "Prop ID"
        Me.PropertyIDDataGridViewTextBoxColumn.Name = "PropertyIDDataGridViewTextBoxColumn"
        Me.PropertyIDDataGridViewTextBoxColumn.Width = 71
        '
        'dgvViewCol_DataType
        '
        Me.dgvViewCol_DataType.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.dgvViewCol_DataType.DataPropertyName = "DataType"
        Me.dgvViewCol_DataType.HeaderText = "Data Type"
        Me.dgvViewCol_DataType.Name = "dgvViewCol_DataType"
        Me.dgvViewCol_DataType.Width = 83
        '
        'DefaultValueDataGridViewTextBoxColumn
        '
        Me.DefaultValueDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DefaultValueDataGridViewTextBoxColumn.DataPropertyName = "DefaultValue"
        Me.DefaultValueDataGridViewTextBoxColumn.HeaderText = "Init. Col. Value"
        Me.DefaultValueDataGridViewTextBoxColumn.Name = "DefaultValueDataGridViewTextBoxColumn"
        Me.DefaultValueDataGridViewTextBoxColumn.Width = 107
        '
        'SortOrderDataGridViewTextBoxColumn
        '
        Me.SortOrderDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.SortOrderDataGridViewTextBoxColumn.DataPropertyName = "SortOrder"
        Me.SortOrderDataGridViewTextBoxColumn.HeaderText = "Sort Order"
        Me.SortOrderDataGridViewTextBoxColumn.Name = "SortOrderDataGridViewTextBoxColumn"
        Me.SortOrderDataGridViewTextBoxColumn.Width = 86
        '
        'ViewColumn_BS
        '
        Me.ViewColumn_BS.DataMember = "vViewColumn"
        Me.ViewColumn_BS.DataSource = Me.RefData_DS
        '
        'tlpViewColumnProp
        '
        Me.tlpViewColumnProp.AutoSize = True
        Me.tlpViewColumnProp.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpViewColumnProp.ColumnCount = 5
        Me.tlpViewColumnProp.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.tlpViewColumnProp.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpViewColumnProp.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.tlpViewColumnProp.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpViewColumnProp.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.tlpViewColumnProp.Controls.Add(Me.txtViewCol_HighLimitValue, 3, 6)
        Me.tlpViewColumnProp.Controls.Add(Me.lblViewCol_HighLimitValue, 2, 6)
        Me.tlpViewColumnProp.Controls.Add(Me.lblViewCol_ID, 0, 0)
        Me.tlpViewColumnProp.Controls.Add(Me.txtViewCol_LowLimitValue, 1, 6)
        Me.tlpViewColumnProp.Controls.Add(Me.txtViewCol_ID, 1, 0)
        Me.tlpViewColumnProp.Controls.Add(Me.lblViewCol_DisplayLabel, 0, 1)
        Me.tlpViewColumnProp.Controls.Add(Me.txtViewCol_DisplayLabel, 1, 1)
        Me.tlpViewColumnProp.Controls.Add(Me.lblViewCol_PropertyID, 0, 4)
        Me.tlpViewColumnProp.Controls.Add(Me.lblViewCol_DataType_EID, 0, 5)
        Me.tlpViewColumnProp.Controls.Add(Me.lblViewCol_LowLimitValue, 0, 6)
        Me.tlpViewColumnProp.Controls.Add(Me.lblViewCol_MaxLenght, 0, 7)
        Me.tlpViewColumnProp.Controls.Add(Me.txtViewCol_MaxLength, 1, 7)
        Me.tlpViewColumnProp.Controls.Add(Me.lblViewCol_DefaultValue, 0, 8)
        Me.tlpViewColumnProp.Controls.Add(Me.txtViewCol_DefaultValue, 1, 8)
        Me.tlpViewColumnProp.Controls.Add(Me.lblViewCol_SortOrder, 0, 9)
        Me.tlpViewColumnProp.Controls.Add(Me.txtViewCol_SortOrder, 1, 9)
        Me.tlpViewColumnProp.Controls.Add(Me.lblViewCol_AttributeName, 0, 2)
        Me.tlpViewColumnProp.Controls.Add(Me.txtViewCol_AttributeName, 1, 2)
        Me.tlpViewColumnProp.Controls.Add(Me.txtViewCol_DataType, 1, 5)
        Me.tlpViewColumnProp.Controls.Add(Me.btnAttributeName_Browse, 4, 2)
        Me.tlpViewColumnProp.Controls.Add(Me.txtViewCol_Property, 1, 4)
        Me.tlpViewColumnProp.Controls.Add(Me.cmbViewCol_PropertyID, 1, 3)
        Me.tlpViewColumnProp.Controls.Add(Me.txtViewCol_PropertyID, 3, 4)
        Me.tlpViewColumnProp.Controls.Add(Me.txtViewCol_PropertyEnumSet_ID, 3, 5)
        Me.tlpViewColumnProp.Dock = System.Windows.Forms.DockStyle.Top
        Me.tlpViewColumnProp.Location = New System.Drawing.Point(0, 0)
        Me.tlpViewColumnProp.Name = "tlpViewColumnProp"
        Me.tlpViewColumnProp.RowCount = 11
        Me.tlpViewColumnProp.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tlpViewColumnProp.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tlpViewColumnProp.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tlpViewColumnProp.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tlpViewColumnProp.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tlpViewColumnProp.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tlpViewColumnProp.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tlpViewColumnProp.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tlpViewColumnProp.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tlpViewColumnProp.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tlpViewColumnProp.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.tlpViewColumnProp.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpViewColumnProp.Size = New System.Drawing.Size(522, 302)
        Me.tlpViewColumnProp.TabIndex = 0
        '
        'txtViewCol_HighLimitValue
        '
        Me.txtViewCol_HighLimitValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtViewCol_HighLimitValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtViewCol_HighLimitValue.Location = New System.Drawing.Point(360, 167)
        Me.txtViewCol_HighLimitValue.MaxLength = 20
        Me.txtViewCol_HighLimitValue.Name = "txtViewCol_HighLimitValue"
        Me.txtViewCol_HighLimitValue.Size = New System.Drawing.Size(127, 21)
        Me.txtViewCol_HighLimitValue.TabIndex = 2
        '
        'lblViewCol_HighLimitValue
        '
        Me.lblViewCol_HighLimitValue.AutoSize = True
        Me.lblViewCol_HighLimitValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblViewCol_HighLimitValue.Location = New System.Drawing.Point(258, 167)
        Me.lblViewCol_HighLimitValue.Margin = New System.Windows.Forms.Padding(3)
        Me.lblViewCol_HighLimitValue.Name = "lblViewCol_HighLimitValue"
        Me.lblViewCol_HighLimitValue.Size = New System.Drawing.Size(96, 21)
        Me.lblViewCol_HighLimitValue.TabIndex = 0
        Me.lblViewCol_HighLimitValue.Text = "High Limit Value"
        Me.lblViewCol_HighLimitValue.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblViewCol_ID
        '
        Me.lblViewCol_ID.AutoSize = True
        Me.lblViewCol_ID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblViewCol_ID.Location = New System.Drawing.Point(3, 3)
        Me.lblViewCol_ID.Margin = New System.Windows.Forms.Padding(3)
        Me.lblViewCol_ID.MinimumSize = New System.Drawing.Size(90, 0)
        Me.lblViewCol_ID.Name = "lblViewCol_ID"
        Me.lblViewCol_ID.Size = New System.Drawing.Size(116, 21)
        Me.lblViewCol_ID.TabIndex = 0
        Me.lblViewCol_ID.Text = "ID"
        Me.lblViewCol_ID.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtViewCol_LowLimitValue
        '
        Me.txtViewCol_LowLimitValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtViewCol_LowLimitValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtViewCol_LowLimitValue.Location = New System.Drawing.Point(125, 167)
        Me.txtViewCol_LowLimitValue.MaxLength = 20
        Me.txtViewCol_LowLimitValue.Name = "txtViewCol_LowLimitValue"
        Me.txtViewCol_LowLimitValue.Size = New System.Drawing.Size(127, 21)
        Me.txtViewCol_LowLimitValue.TabIndex = 1
        '
        'txtViewCol_ID
        '
        Me.txtViewCol_ID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tlpViewColumnProp.SetColumnSpan(Me.txtViewCol_ID, 3)
        Me.txtViewCol_ID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtViewCol_ID.Location = New System.Drawing.Point(125, 3)
        Me.txtViewCol_ID.Name = "txtViewCol_ID"
        Me.txtViewCol_ID.ReadOnly = True
        Me.txtViewCol_ID.Size = New System.Drawing.Size(362, 21)
        Me.txtViewCol_ID.TabIndex = 1
        '
        'lblViewCol_DisplayLabel
        '
        Me.lblViewCol_DisplayLabel.AutoSize = True
        Me.lblViewCol_DisplayLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblViewCol_DisplayLabel.Location = New System.Drawing.Point(3, 30)
        Me.lblViewCol_DisplayLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.lblViewCol_DisplayLabel.Name = "lblViewCol_DisplayLabel"
        Me.lblViewCol_DisplayLabel.Size = New System.Drawing.Size(116, 21)
        Me.lblViewCol_DisplayLabel.TabIndex = 2
        Me.lblViewCol_DisplayLabel.Text = "Column Title"
        Me.lblViewCol_DisplayLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtViewCol_DisplayLabel
        '
        Me.txtViewCol_DisplayLabel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tlpViewColumnProp.SetColumnSpan(Me.txtViewCol_DisplayLabel, 3)
        Me.txtViewCol_DisplayLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtViewCol_DisplayLabel.Location = New System.Drawing.Point(125, 30)
        Me.txtViewCol_DisplayLabel.MaxLength = 50
        Me.txtViewCol_DisplayLabel.Name = "txtViewCol_DisplayLabel"
        Me.txtViewCol_DisplayLabel.Size = New System.Drawing.Size(362, 21)
        Me.txtViewCol_DisplayLabel.TabIndex = 3
        '
        'lblViewCol_PropertyID
        '
        Me.lblViewCol_PropertyID.AutoSize = True
        Me.lblViewCol_PropertyID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblViewCol_PropertyID.Location = New System.Drawing.Point(3, 113)
        Me.lblViewCol_PropertyID.Margin = New System.Windows.Forms.Padding(3)
        Me.lblViewCol_PropertyID.Name = "lblViewCol_PropertyID"
        Me.lblViewCol_PropertyID.Size = New System.Drawing.Size(116, 21)
        Me.lblViewCol_PropertyID.TabIndex = 6
        Me.lblViewCol_PropertyID.Text = "Property"
        Me.lblViewCol_PropertyID.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblViewCol_DataType_EID
        '
        Me.lblViewCol_DataType_EID.AutoSize = True
        Me.lblViewCol_DataType_EID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblViewCol_DataType_EID.Location = New System.Drawing.Point(3, 140)
        Me.lblViewCol_DataType_EID.Margin = New System.Windows.Forms.Padding(3)
        Me.lblViewCol_DataType_EID.Name = "lblViewCol_DataType_EID"
        Me.lblViewCol_DataType_EID.Size = New System.Drawing.Size(116, 21)
        Me.lblViewCol_DataType_EID.TabIndex = 9
        Me.lblViewCol_DataType_EID.Text = "Data Type"
        Me.lblViewCol_DataType_EID.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblViewCol_LowLimitValue
        '
        Me.lblViewCol_LowLimitValue.AutoSize = True
        Me.lblViewCol_LowLimitValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblViewCol_LowLimitValue.Location = New System.Drawing.Point(3, 167)
        Me.lblViewCol_LowLimitValue.Margin = New System.Windows.Forms.Padding(3)
        Me.lblViewCol_LowLimitValue.Name = "lblViewCol_LowLimitValue"
        Me.lblViewCol_LowLimitValue.Size = New System.Drawing.Size(116, 21)
        Me.lblViewCol_LowLimitValue.TabIndex = 10
        Me.lblViewCol_LowLimitValue.Text = "Low Limit Value"
        Me.lblViewCol_LowLimitValue.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblViewCol_MaxLenght
        '
        Me.lblViewCol_MaxLenght.AutoSize = True
        Me.lblViewCol_MaxLenght.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblViewCol_MaxLenght.Location = New System.Drawing.Point(3, 194)
        Me.lblViewCol_MaxLenght.Margin = New System.Windows.Forms.Padding(3)
        Me.lblViewCol_MaxLenght.Name = "lblViewCol_MaxLenght"
        Me.lblViewCol_MaxLenght.Size = New System.Drawing.Size(116, 21)
        Me.lblViewCol_MaxLenght.TabIndex = 12
        Me.lblViewCol_MaxLenght.Text = "Max Length"
        Me.lblViewCol_MaxLenght.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtViewCol_MaxLength
        '
        Me.txtViewCol_MaxLength.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tlpViewColumnProp.SetColumnSpan(Me.txtViewCol_MaxLength, 3)
        Me.txtViewCol_MaxLength.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtViewCol_MaxLength.Location = New System.Drawing.Point(125, 194)
        Me.txtViewCol_MaxLength.MaxLength = 11
        Me.txtViewCol_MaxLength.Name = "txtViewCol_MaxLength"
        Me.txtViewCol_MaxLength.Size = New System.Drawing.Size(362, 21)
        Me.txtViewCol_MaxLength.TabIndex = 13
        '
        'lblViewCol_DefaultValue
        '
        Me.lblViewCol_DefaultValue.AutoSize = True
        Me.lblViewCol_DefaultValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblViewCol_DefaultValue.Location = New System.Drawing.Point(3, 221)
        Me.lblViewCol_DefaultValue.Margin = New System.Windows.Forms.Padding(3)
        Me.lblViewCol_DefaultValue.Name = "lblViewCol_DefaultValue"
        Me.lblViewCol_DefaultValue.Size = New System.Drawing.Size(116, 21)
        Me.lblViewCol_DefaultValue.TabIndex = 14
        Me.lblViewCol_DefaultValue.Text = "Initial Column Value"
        Me.lblViewCol_DefaultValue.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtViewCol_DefaultValue
        '
        Me.txtViewCol_DefaultValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tlpViewColumnProp.SetColumnSpan(Me.txtViewCol_DefaultValue, 3)
        Me.txtViewCol_DefaultValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtViewCol_DefaultValue.Location = New System.Drawing.Point(125, 221)
        Me.txtViewCol_DefaultValue.MaxLength = 50
        Me.txtViewCol_DefaultValue.Name = "txtViewCol_DefaultValue"
        Me.txtViewCol_DefaultValue.Size = New System.Drawing.Size(362, 21)
        Me.txtViewCol_DefaultValue.TabIndex = 15
        '
        'lblViewCol_SortOrder
        '
        Me.lblViewCol_SortOrder.AutoSize = True
        Me.lblViewCol_SortOrder.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblViewCol_SortOrder.Location = New System.Drawing.Point(3, 248)
        Me.lblViewCol_SortOrder.Margin = New System.Windows.Forms.Padding(3)
        Me.lblViewCol_SortOrder.Name = "lblViewCol_SortOrder"
        Me.lblViewCol_SortOrder.Size = New System.Drawing.Size(116, 21)
        Me.lblViewCol_SortOrder.TabIndex = 16
        Me.lblViewCol_SortOrder.Text = "Column Sort Order"
        Me.lblViewCol_SortOrder.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtViewCol_SortOrder
        '
        Me.txtViewCol_SortOrder.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tlpViewColumnProp.SetColumnSpan(Me.txtViewCol_SortOrder, 3)
        Me.txtViewCol_SortOrder.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtViewCol_SortOrder.Location = New System.Drawing.Point(125, 248)
        Me.txtViewCol_SortOrder.Name = "txtViewCol_SortOrder"
        Me.txtViewCol_SortOrder.Size = New System.Drawing.Size(362, 21)
        Me.txtViewCol_SortOrder.TabIndex = 17
        '
        'lblViewCol_AttributeName
        '
        Me.lblViewCol_AttributeName.AutoSize = True
        Me.lblViewCol_AttributeName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblViewCol_AttributeName.Location = New System.Drawing.Point(3, 57)
        Me.lblViewCol_AttributeName.Margin = New System.Windows.Forms.Padding(3)
        Me.lblViewCol_AttributeName.Name = "lblViewCol_AttributeName"
        Me.lblViewCol_AttributeName.Size = New System.Drawing.Size(116, 21)
        Me.lblViewCol_AttributeName.TabIndex = 18
        Me.lblViewCol_AttributeName.Text = "BACoid"
        Me.lblViewCol_AttributeName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtViewCol_AttributeName
        '
        Me.txtViewCol_AttributeName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tlpViewColumnProp.SetColumnSpan(Me.txtViewCol_AttributeName, 3)
        Me.txtViewCol_AttributeName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtViewCol_AttributeName.Location = New System.Drawing.Point(125, 57)
        Me.txtViewCol_AttributeName.MaxLength = 50
        Me.txtViewCol_AttributeName.Name = "txtViewCol_AttributeName"
        Me.txtViewCol_AttributeName.ReadOnly = True
        Me.txtViewCol_AttributeName.Size = New System.Drawing.Size(362, 21)
        Me.txtViewCol_AttributeName.TabIndex = 19
        '
        'txtViewCol_DataType
        '
        Me.txtViewCol_DataType.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tlpViewColumnProp.SetColumnSpan(Me.txtViewCol_DataType, 2)
        Me.txtViewCol_DataType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtViewCol_DataType.Location = New System.Drawing.Point(125, 140)
        Me.txtViewCol_DataType.Name = "txtViewCol_DataType"
        Me.txtViewCol_DataType.ReadOnly = True
        Me.txtViewCol_DataType.Size = New System.Drawing.Size(229, 21)
        Me.txtViewCol_DataType.TabIndex = 22
        '
        'btnAttributeName_Browse
        '
        Me.btnAttributeName_Browse.AutoEllipsis = True
        Me.btnAttributeName_Browse.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnAttributeName_Browse.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAttributeName_Browse.Location = New System.Drawing.Point(491, 57)
        Me.btnAttributeName_Browse.Margin = New System.Windows.Forms.Padding(1, 3, 3, 3)
        Me.btnAttributeName_Browse.MaximumSize = New System.Drawing.Size(0, 21)
        Me.btnAttributeName_Browse.Name = "btnAttributeName_Browse"
        Me.btnAttributeName_Browse.Size = New System.Drawing.Size(28, 21)
        Me.btnAttributeName_Browse.TabIndex = 23
        Me.btnAttributeName_Browse.Text = " Select CAF Parameter"
        Me.btnAttributeName_Browse.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnAttributeName_Browse.UseVisualStyleBackColor = True
        '
        'txtViewCol_Property
        '
        Me.txtViewCol_Property.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tlpViewColumnProp.SetColumnSpan(Me.txtViewCol_Property, 2)
        Me.txtViewCol_Property.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtViewCol_Property.Location = New System.Drawing.Point(125, 113)
        Me.txtViewCol_Property.MaxLength = 255
        Me.txtViewCol_Property.Name = "txtViewCol_Property"
        Me.txtViewCol_Property.ReadOnly = True
        Me.txtViewCol_Property.Size = New System.Drawing.Size(229, 21)
        Me.txtViewCol_Property.TabIndex = 5
        '
        'cmbViewCol_PropertyID
        '
        Me.tlpViewColumnProp.SetColumnSpan(Me.cmbViewCol_PropertyID, 3)
        Me.cmbViewCol_PropertyID.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbViewCol_PropertyID.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbViewCol_PropertyID.FormattingEnabled = True
        Me.cmbViewCol_PropertyID.Location = New System.Drawing.Point(125, 84)
        Me.cmbViewCol_PropertyID.Name = "cmbViewCol_PropertyID"
        Me.cmbViewCol_PropertyID.Size = New System.Drawing.Size(362, 23)
        Me.cmbViewCol_PropertyID.TabIndex = 21
        Me.cmbViewCol_PropertyID.Visible = False
        '
        'txtViewCol_PropertyID
        '
        Me.txtViewCol_PropertyID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtViewCol_PropertyID.Location = New System.Drawing.Point(360, 113)
        Me.txtViewCol_PropertyID.Name = "txtViewCol_PropertyID"
        Me.txtViewCol_PropertyID.ReadOnly = True
        Me.txtViewCol_PropertyID.Size = New System.Drawing.Size(127, 21)
        Me.txtViewCol_PropertyID.TabIndex = 24
        '
        'txtViewCol_PropertyEnumSet_ID
        '
        Me.txtViewCol_PropertyEnumSet_ID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtViewCol_PropertyEnumSet_ID.Location = New System.Drawing.Point(360, 140)
        Me.txtViewCol_PropertyEnumSet_ID.Name = "txtViewCol_PropertyEnumSet_ID"
        Me.txtViewCol_PropertyEnumSet_ID.ReadOnly = True
        Me.txtViewCol_PropertyEnumSet_ID.Size = New System.Drawing.Size(127, 21)
        Me.txtViewCol_PropertyEnumSet_ID.TabIndex = 25
        '
        'tmrSetViewFocus
        '
        Me.tmrSetViewFocus.Interval = 200
        '
        'tmrSetViewColFocus
        '
        Me.tmrSetViewColFocus.Interval = 200
        '
        'ErrorProvider
        '
        Me.ErrorProvider.ContainerControl = Me
        '
        'OpenFileDialog
        '
        Me.OpenFileDialog.FileName = "OpenFileDialog1"
        '
        'FrmViewDefinition
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(817, 643)
        Me.Controls.Add(Me.tlpMain)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmViewDefinition"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "APLT - View Definition"
        Me.tlpMain.ResumeLayout(False)
        Me.tlpMain.PerformLayout()
        Me.tlpBottom.ResumeLayout(False)
        Me.tlpBottom.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.tlpLeftPanel.ResumeLayout(False)
        Me.tlpLeftPanel.PerformLayout()
        Me.tsViewGrid.ResumeLayout(False)
        Me.tsViewGrid.PerformLayout()
        CType(Me.dgvView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.View_BS, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RefData_DS, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabMain.ResumeLayout(False)
        Me.tbpProp.ResumeLayout(False)
        Me.tbpProp.PerformLayout()
        Me.tlpViewProp.ResumeLayout(False)
        Me.tlpViewProp.PerformLayout()
        Me.tsViewProp.ResumeLayout(False)
        Me.tsViewProp.PerformLayout()
        Me.tbpColumnDef.ResumeLayout(False)
        Me.tlpViewColumn.ResumeLayout(False)
        Me.tlpViewColumn.PerformLayout()
        Me.tsViewCol.ResumeLayout(False)
        Me.tsViewCol.PerformLayout()
        Me.splViewColumn.Panel1.ResumeLayout(False)
        Me.splViewColumn.Panel2.ResumeLayout(False)
        Me.splViewColumn.Panel2.PerformLayout()
        CType(Me.splViewColumn, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splViewColumn.ResumeLayout(False)
        CType(Me.dgvViewCol, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ViewColumn_BS, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tlpViewColumnProp.ResumeLayout(False)
        Me.tlpViewColumnProp.PerformLayout()
        CType(Me.ErrorProvider, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
