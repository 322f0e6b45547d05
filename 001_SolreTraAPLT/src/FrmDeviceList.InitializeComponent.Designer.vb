Partial Class FrmDeviceList
    Inherits System.Windows.Forms.Form

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmDeviceList))
        Dim DataGridViewCellStyle58 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle59 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle60 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle61 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle62 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle63 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle64 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle65 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle66 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle67 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle68 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle69 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle70 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle71 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle72 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle73 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle74 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle75 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle76 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle77 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle78 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle79 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle80 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle81 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle82 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle83 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
        Me.tsMain = New System.Windows.Forms.ToolStrip()
        Me.tsbAdd = New System.Windows.Forms.ToolStripButton()
        Me.tsbDelete = New System.Windows.Forms.ToolStripButton()
        Me.tsbEdit = New System.Windows.Forms.ToolStripButton()
        Me.TsbRefreshGrid = New System.Windows.Forms.ToolStripButton()
        Me.tssSep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbExport = New System.Windows.Forms.ToolStripButton()
        Me.tsbImport = New System.Windows.Forms.ToolStripButton()
        Me.tssSep2 = New System.Windows.Forms.ToolStripSeparator()
        Me.TslView = New System.Windows.Forms.ToolStripLabel()
        Me.TscViewCombo = New System.Windows.Forms.ToolStripComboBox()
        Me.TssSep3 = New System.Windows.Forms.ToolStripSeparator()
        Me.TsbShowLog = New System.Windows.Forms.ToolStripButton()
        Me.tsdUtility = New System.Windows.Forms.ToolStripDropDownButton()
        Me.mnuDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsbNeverMulticast = New System.Windows.Forms.ToolStripButton()
        Me.TslTransferPreference = New System.Windows.Forms.ToolStripLabel()
        Me.TslSpace = New System.Windows.Forms.ToolStripLabel()
        Me.TscIncludeFirmware = New System.Windows.Forms.ToolStripComboBox()
        Me.TslIncludeFirmware = New System.Windows.Forms.ToolStripLabel()
        Me.dgvMain = New System.Windows.Forms.DataGridView()
        Me.DeviceList_BS = New System.Windows.Forms.BindingSource(Me.components)
        Me.Utils_DS = New SolreTra.APLT.Utils_DS()
        Me.tlpBottomLine1 = New System.Windows.Forms.TableLayoutPanel()
        Me.btnSelectAll = New System.Windows.Forms.Button()
        Me.btnUnselectAll = New System.Windows.Forms.Button()
        Me.btnGetDeviceInfo = New System.Windows.Forms.Button()
        Me.btnDiscovery = New System.Windows.Forms.Button()
        Me.btnStop = New System.Windows.Forms.Button()
        Me.btnValidate = New System.Windows.Forms.Button()
        Me.ContextMenu_BoolColumn = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmCheckSelected = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmCheckAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.tssCheckSep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmUncheckSelected = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmUncheckAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.bgwGetControllerInfo = New System.ComponentModel.BackgroundWorker()
        Me.ContextMenu_CAFColumn = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmCAF_Copy = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmCAF_Paste = New System.Windows.Forms.ToolStripMenuItem()
        Me.tssCAFFilename_Sep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmCAF_ClearSelected = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmCAF_ClearAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.tssCAFFilename_Sep2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmCAF_BrowseFilename = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenu_TextColumn = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.TsmText_Copy = New System.Windows.Forms.ToolStripMenuItem()
        Me.TsmText_Paste = New System.Windows.Forms.ToolStripMenuItem()
        Me.TssText_Sep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.TsmText_ClearSelected = New System.Windows.Forms.ToolStripMenuItem()
        Me.TsmText_ClearAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.DgvMain_RowIndex = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvMain_Selected = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.dgvMain_Discovered = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.dgvMain_Status = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvMain_LoadActionDisplay = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DgvMain_Attempt = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvMain_DownloadStatus = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvMain_ComputerName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvMain_SystemName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvMain_DeviceName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvMain_ModelName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvMain_ControllerNumber = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvMain_InstanceNumber = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvMain_MACAddress = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvMain_CAFfilename = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvMain_BrowseCAFFilename = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.dgvMain_DHCPEnabled = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.dgvMain_IPAddress = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvMain_IPMask = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvMain_IPRouter = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvMain_ActivateAfterTransfer = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.dgvMain_EnableLogicWhenActivated = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.dgvMain_BootCodeVersion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvMain_MainCodeVersion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvMain_ForceBootDownload = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.dgvMain_ForceMainDownload = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.dgvMain_BootDownloadLocked = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.dgvMain_MainDownloadLocked = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.dgvMain_CmdAction = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.tlpMain.SuspendLayout()
        Me.tsMain.SuspendLayout()
        CType(Me.dgvMain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DeviceList_BS, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Utils_DS, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tlpBottomLine1.SuspendLayout()
        Me.ContextMenu_BoolColumn.SuspendLayout()
        Me.ContextMenu_CAFColumn.SuspendLayout()
        Me.ContextMenu_TextColumn.SuspendLayout()
        Me.SuspendLayout()
        '
        'tlpMain
        '
        Me.tlpMain.ColumnCount = 1
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.Controls.Add(Me.tsMain, 0, 0)
        Me.tlpMain.Controls.Add(Me.dgvMain, 0, 1)
        Me.tlpMain.Controls.Add(Me.tlpBottomLine1, 0, 2)
        Me.tlpMain.Location = New System.Drawing.Point(28, 56)
        Me.tlpMain.Name = "tlpMain"
        Me.tlpMain.RowCount = 3
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpMain.Size = New System.Drawing.Size(956, 480)
        Me.tlpMain.TabIndex = 1
        '
        'tsMain
        '
        Me.tsMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tsMain.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbAdd, Me.tsbDelete, Me.tsbEdit, Me.TsbRefreshGrid, Me.tssSep1, Me.tsbExport, Me.tsbImport, Me.tssSep2, Me.TslView, Me.TscViewCombo, Me.TssSep3, Me.TsbShowLog, Me.tsdUtility, Me.tsbNeverMulticast, Me.TslTransferPreference, Me.TslSpace, Me.TscIncludeFirmware, Me.TslIncludeFirmware})
        Me.tsMain.Location = New System.Drawing.Point(10, 0)
        Me.tsMain.Margin = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.tsMain.Name = "tsMain"
        Me.tsMain.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tsMain.Size = New System.Drawing.Size(936, 25)
        Me.tsMain.TabIndex = 2
        Me.tsMain.Text = "ToolStrip1"
        '
        'tsbAdd
        '
        Me.tsbAdd.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbAdd.Image = My.Resources.Resources.Add_16x
        Me.tsbAdd.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbAdd.Name = "tsbAdd"
        Me.tsbAdd.Size = New System.Drawing.Size(23, 22)
        Me.tsbAdd.Text = "Add a new row"
        '
        'tsbDelete
        '
        Me.tsbDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbDelete.Image = My.Resources.Resources.Delete_16x
        Me.tsbDelete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbDelete.Name = "tsbDelete"
        Me.tsbDelete.Size = New System.Drawing.Size(23, 22)
        Me.tsbDelete.Text = "Delete selected row(s)"
        '
        'tsbEdit
        '
        Me.tsbEdit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbEdit.Image = My.Resources.Resources.Edit_16x
        Me.tsbEdit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbEdit.Name = "tsbEdit"
        Me.tsbEdit.Size = New System.Drawing.Size(23, 22)
        Me.tsbEdit.Text = "Edit selected row"
        '
        'TsbRefreshGrid
        '
        Me.TsbRefreshGrid.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TsbRefreshGrid.Image = My.Resources.Resources.refresh
        Me.TsbRefreshGrid.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TsbRefreshGrid.Name = "TsbRefreshGrid"
        Me.TsbRefreshGrid.Size = New System.Drawing.Size(23, 22)
        Me.TsbRefreshGrid.ToolTipText = "Refresh grid"
        '
        'tssSep1
        '
        Me.tssSep1.Name = "tssSep1"
        Me.tssSep1.Size = New System.Drawing.Size(6, 25)
        '
        'tsbExport
        '
        Me.tsbExport.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbExport.Image = My.Resources.Resources.Export_16ICO
        Me.tsbExport.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbExport.Name = "tsbExport"
        Me.tsbExport.Size = New System.Drawing.Size(23, 22)
        Me.tsbExport.Text = "Export to Excel file"
        '
        'tsbImport
        '
        Me.tsbImport.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbImport.Image = My.Resources.Resources.Import_16ICO
        Me.tsbImport.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbImport.Name = "tsbImport"
        Me.tsbImport.Size = New System.Drawing.Size(23, 22)
        Me.tsbImport.Text = "Import from Excel file"
        '
        'tssSep2
        '
        Me.tssSep2.Name = "tssSep2"
        Me.tssSep2.Size = New System.Drawing.Size(6, 25)
        '
        'TslView
        '
        Me.TslView.Name = "TslView"
        Me.TslView.Size = New System.Drawing.Size(32, 22)
        Me.TslView.Text = "View"
        '
        'TscViewCombo
        '
        Me.TscViewCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TscViewCombo.Name = "TscViewCombo"
        Me.TscViewCombo.Size = New System.Drawing.Size(200, 25)
        '
        'TssSep3
        '
        Me.TssSep3.Name = "TssSep3"
        Me.TssSep3.Size = New System.Drawing.Size(6, 25)
        '
        'TsbShowLog
        '
        Me.TsbShowLog.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TsbShowLog.Image = My.Resources.Resources.log_file_jalberio_cyan1
        Me.TsbShowLog.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TsbShowLog.Name = "TsbShowLog"
        Me.TsbShowLog.Size = New System.Drawing.Size(23, 22)
        Me.TsbShowLog.Text = "Show Log file"
        '
        'tsdUtility
        '
        Me.tsdUtility.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsdUtility.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuDelete})
        Me.tsdUtility.Image = CType(resources.GetObject("tsdUtility.Image"), System.Drawing.Image)
        Me.tsdUtility.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsdUtility.Name = "tsdUtility"
        Me.tsdUtility.Size = New System.Drawing.Size(29, 22)
        Me.tsdUtility.Text = "Utility"
        '
        'mnuDelete
        '
        Me.mnuDelete.Name = "mnuDelete"
        Me.mnuDelete.ShortcutKeys = System.Windows.Forms.Keys.Delete
        Me.mnuDelete.Size = New System.Drawing.Size(131, 22)
        Me.mnuDelete.Text = "Delete"
        '
        'tsbNeverMulticast
        '
        Me.tsbNeverMulticast.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tsbNeverMulticast.CheckOnClick = True
        Me.tsbNeverMulticast.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbNeverMulticast.Image = My.Resources.Resources.CheckboxUncheck_16x
        Me.tsbNeverMulticast.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbNeverMulticast.Name = "tsbNeverMulticast"
        Me.tsbNeverMulticast.Size = New System.Drawing.Size(23, 22)
        '
        'TslTransferPreference
        '
        Me.TslTransferPreference.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.TslTransferPreference.Name = "TslTransferPreference"
        Me.TslTransferPreference.Size = New System.Drawing.Size(90, 22)
        Me.TslTransferPreference.Text = "Never Multicast"
        '
        'TslSpace
        '
        Me.TslSpace.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.TslSpace.Name = "TslSpace"
        Me.TslSpace.Size = New System.Drawing.Size(16, 22)
        Me.TslSpace.Text = "   "
        '
        'TscIncludeFirmware
        '
        Me.TscIncludeFirmware.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.TscIncludeFirmware.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TscIncludeFirmware.Items.AddRange(New Object() {"0 - Never", "1 - Required Only", "2 - Upgrade Only", "3 - Always"})
        Me.TscIncludeFirmware.Name = "TscIncludeFirmware"
        Me.TscIncludeFirmware.Size = New System.Drawing.Size(121, 25)
        '
        'TslIncludeFirmware
        '
        Me.TslIncludeFirmware.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.TslIncludeFirmware.Name = "TslIncludeFirmware"
        Me.TslIncludeFirmware.Size = New System.Drawing.Size(98, 22)
        Me.TslIncludeFirmware.Text = "Include Firmware"
        '
        'dgvMain
        '
        Me.dgvMain.AllowUserToAddRows = False
        Me.dgvMain.AllowUserToDeleteRows = False
        Me.dgvMain.AutoGenerateColumns = False
        Me.dgvMain.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        DataGridViewCellStyle58.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle58.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle58.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle58.ForeColor = System.Drawing.SystemColors.Desktop
        DataGridViewCellStyle58.SelectionBackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle58.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle58.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvMain.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle58
        Me.dgvMain.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvMain.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DgvMain_RowIndex, Me.dgvMain_Selected, Me.dgvMain_Discovered, Me.dgvMain_Status, Me.dgvMain_LoadActionDisplay, Me.DgvMain_Attempt, Me.dgvMain_DownloadStatus, Me.dgvMain_ComputerName, Me.dgvMain_SystemName, Me.dgvMain_DeviceName, Me.dgvMain_ModelName, Me.dgvMain_ControllerNumber, Me.dgvMain_InstanceNumber, Me.dgvMain_MACAddress, Me.dgvMain_CAFfilename, Me.dgvMain_BrowseCAFFilename, Me.dgvMain_DHCPEnabled, Me.dgvMain_IPAddress, Me.dgvMain_IPMask, Me.dgvMain_IPRouter, Me.dgvMain_ActivateAfterTransfer, Me.dgvMain_EnableLogicWhenActivated, Me.dgvMain_BootCodeVersion, Me.dgvMain_MainCodeVersion, Me.dgvMain_ForceBootDownload, Me.dgvMain_ForceMainDownload, Me.dgvMain_BootDownloadLocked, Me.dgvMain_MainDownloadLocked, Me.dgvMain_CmdAction})
        Me.dgvMain.DataSource = Me.DeviceList_BS
        Me.dgvMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvMain.EnableHeadersVisualStyles = False
        Me.dgvMain.Location = New System.Drawing.Point(3, 28)
        Me.dgvMain.Name = "dgvMain"
        Me.dgvMain.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        Me.dgvMain.RowHeadersWidth = 25
        Me.dgvMain.Size = New System.Drawing.Size(950, 416)
        Me.dgvMain.TabIndex = 2
        '
        'DeviceList_BS
        '
        Me.DeviceList_BS.DataMember = "DeviceList"
        Me.DeviceList_BS.DataSource = Me.Utils_DS
        Me.DeviceList_BS.Filter = ""
        '
        'Utils_DS
        '
        Me.Utils_DS.DataSetName = "Utils_DS"
        Me.Utils_DS.SchemaSerializationMode = System.Data.SchemaSerializationMode.IncludeSchema
        '
        'tlpBottomLine1
        '
        Me.tlpBottomLine1.AutoSize = True
        Me.tlpBottomLine1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpBottomLine1.ColumnCount = 7
        Me.tlpBottomLine1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpBottomLine1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpBottomLine1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpBottomLine1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpBottomLine1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpBottomLine1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpBottomLine1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpBottomLine1.Controls.Add(Me.btnSelectAll, 0, 0)
        Me.tlpBottomLine1.Controls.Add(Me.btnUnselectAll, 1, 0)
        Me.tlpBottomLine1.Controls.Add(Me.btnGetDeviceInfo, 4, 0)
        Me.tlpBottomLine1.Controls.Add(Me.btnDiscovery, 5, 0)
        Me.tlpBottomLine1.Controls.Add(Me.btnStop, 6, 0)
        Me.tlpBottomLine1.Controls.Add(Me.btnValidate, 2, 0)
        Me.tlpBottomLine1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpBottomLine1.Location = New System.Drawing.Point(0, 447)
        Me.tlpBottomLine1.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpBottomLine1.Name = "tlpBottomLine1"
        Me.tlpBottomLine1.RowCount = 1
        Me.tlpBottomLine1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpBottomLine1.Size = New System.Drawing.Size(956, 33)
        Me.tlpBottomLine1.TabIndex = 3
        '
        'btnSelectAll
        '
        Me.btnSelectAll.AutoSize = True
        Me.btnSelectAll.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnSelectAll.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSelectAll.Location = New System.Drawing.Point(3, 3)
        Me.btnSelectAll.MinimumSize = New System.Drawing.Size(100, 0)
        Me.btnSelectAll.Name = "btnSelectAll"
        Me.btnSelectAll.Size = New System.Drawing.Size(100, 27)
        Me.btnSelectAll.TabIndex = 0
        Me.btnSelectAll.Text = "Select All"
        Me.btnSelectAll.UseVisualStyleBackColor = True
        '
        'btnUnselectAll
        '
        Me.btnUnselectAll.AutoSize = True
        Me.btnUnselectAll.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnUnselectAll.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnUnselectAll.Location = New System.Drawing.Point(109, 3)
        Me.btnUnselectAll.MinimumSize = New System.Drawing.Size(100, 0)
        Me.btnUnselectAll.Name = "btnUnselectAll"
        Me.btnUnselectAll.Size = New System.Drawing.Size(100, 27)
        Me.btnUnselectAll.TabIndex = 1
        Me.btnUnselectAll.Text = "Unselect All"
        Me.btnUnselectAll.UseVisualStyleBackColor = True
        '
        'btnGetDeviceInfo
        '
        Me.btnGetDeviceInfo.AutoSize = True
        Me.btnGetDeviceInfo.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnGetDeviceInfo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnGetDeviceInfo.Location = New System.Drawing.Point(640, 3)
        Me.btnGetDeviceInfo.MinimumSize = New System.Drawing.Size(100, 0)
        Me.btnGetDeviceInfo.Name = "btnGetDeviceInfo"
        Me.btnGetDeviceInfo.Size = New System.Drawing.Size(101, 27)
        Me.btnGetDeviceInfo.TabIndex = 3
        Me.btnGetDeviceInfo.Text = "Get Device Info"
        Me.btnGetDeviceInfo.UseVisualStyleBackColor = True
        '
        'btnDiscovery
        '
        Me.btnDiscovery.AutoSize = True
        Me.btnDiscovery.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnDiscovery.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDiscovery.Location = New System.Drawing.Point(747, 3)
        Me.btnDiscovery.MinimumSize = New System.Drawing.Size(100, 0)
        Me.btnDiscovery.Name = "btnDiscovery"
        Me.btnDiscovery.Size = New System.Drawing.Size(100, 27)
        Me.btnDiscovery.TabIndex = 4
        Me.btnDiscovery.Text = "Discover"
        Me.btnDiscovery.UseVisualStyleBackColor = True
        '
        'btnStop
        '
        Me.btnStop.AutoSize = True
        Me.btnStop.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnStop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnStop.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnStop.Location = New System.Drawing.Point(853, 3)
        Me.btnStop.MinimumSize = New System.Drawing.Size(100, 0)
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(100, 27)
        Me.btnStop.TabIndex = 5
        Me.btnStop.Text = "Stop"
        Me.btnStop.UseVisualStyleBackColor = True
        '
        'btnValidate
        '
        Me.btnValidate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnValidate.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnValidate.Location = New System.Drawing.Point(215, 3)
        Me.btnValidate.MinimumSize = New System.Drawing.Size(100, 0)
        Me.btnValidate.Name = "btnValidate"
        Me.btnValidate.Size = New System.Drawing.Size(100, 27)
        Me.btnValidate.TabIndex = 6
        Me.btnValidate.Text = "Validate"
        Me.btnValidate.UseVisualStyleBackColor = True
        '
        'ContextMenu_BoolColumn
        '
        Me.ContextMenu_BoolColumn.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmCheckSelected, Me.tsmCheckAll, Me.tssCheckSep1, Me.tsmUncheckSelected, Me.tsmUncheckAll})
        Me.ContextMenu_BoolColumn.Name = "ContextMenuGrid"
        Me.ContextMenu_BoolColumn.Size = New System.Drawing.Size(201, 98)
        '
        'tsmCheckSelected
        '
        Me.tsmCheckSelected.Name = "tsmCheckSelected"
        Me.tsmCheckSelected.Size = New System.Drawing.Size(200, 22)
        Me.tsmCheckSelected.Text = "Check selected cell(s)"
        '
        'tsmCheckAll
        '
        Me.tsmCheckAll.Name = "tsmCheckAll"
        Me.tsmCheckAll.Size = New System.Drawing.Size(200, 22)
        Me.tsmCheckAll.Text = "Check All"
        '
        'tssCheckSep1
        '
        Me.tssCheckSep1.Name = "tssCheckSep1"
        Me.tssCheckSep1.Size = New System.Drawing.Size(197, 6)
        '
        'tsmUncheckSelected
        '
        Me.tsmUncheckSelected.Name = "tsmUncheckSelected"
        Me.tsmUncheckSelected.Size = New System.Drawing.Size(200, 22)
        Me.tsmUncheckSelected.Text = "Uncheck selected cell(s)"
        '
        'tsmUncheckAll
        '
        Me.tsmUncheckAll.Name = "tsmUncheckAll"
        Me.tsmUncheckAll.Size = New System.Drawing.Size(200, 22)
        Me.tsmUncheckAll.Text = "Uncheck All"
        '
        'OpenFileDialog
        '
        Me.OpenFileDialog.FileName = "OpenFileDialog1"
        '
        'bgwGetControllerInfo
        '
        Me.bgwGetControllerInfo.WorkerSupportsCancellation = True
        '
        'ContextMenu_CAFColumn
        '
        Me.ContextMenu_CAFColumn.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmCAF_Copy, Me.tsmCAF_Paste, Me.tssCAFFilename_Sep1, Me.tsmCAF_ClearSelected, Me.tsmCAF_ClearAll, Me.tssCAFFilename_Sep2, Me.tsmCAF_BrowseFilename})
        Me.ContextMenu_CAFColumn.Name = "ContextMenu_CAFColumn"
        Me.ContextMenu_CAFColumn.Size = New System.Drawing.Size(182, 126)
        '
        'tsmCAF_Copy
        '
        Me.tsmCAF_Copy.Image = My.Resources.Resources.Copy_16x
        Me.tsmCAF_Copy.Name = "tsmCAF_Copy"
        Me.tsmCAF_Copy.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.tsmCAF_Copy.Size = New System.Drawing.Size(181, 22)
        Me.tsmCAF_Copy.Text = "Copy"
        '
        'tsmCAF_Paste
        '
        Me.tsmCAF_Paste.Image = My.Resources.Resources.Paste_16x
        Me.tsmCAF_Paste.Name = "tsmCAF_Paste"
        Me.tsmCAF_Paste.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.V), System.Windows.Forms.Keys)
        Me.tsmCAF_Paste.Size = New System.Drawing.Size(181, 22)
        Me.tsmCAF_Paste.Text = "Paste"
        '
        'tssCAFFilename_Sep1
        '
        Me.tssCAFFilename_Sep1.Name = "tssCAFFilename_Sep1"
        Me.tssCAFFilename_Sep1.Size = New System.Drawing.Size(178, 6)
        '
        'tsmCAF_ClearSelected
        '
        Me.tsmCAF_ClearSelected.Name = "tsmCAF_ClearSelected"
        Me.tsmCAF_ClearSelected.Size = New System.Drawing.Size(181, 22)
        Me.tsmCAF_ClearSelected.Text = "Clear selected cell(s)"
        '
        'tsmCAF_ClearAll
        '
        Me.tsmCAF_ClearAll.Name = "tsmCAF_ClearAll"
        Me.tsmCAF_ClearAll.Size = New System.Drawing.Size(181, 22)
        Me.tsmCAF_ClearAll.Text = "Clear All"
        '
        'tssCAFFilename_Sep2
        '
        Me.tssCAFFilename_Sep2.Name = "tssCAFFilename_Sep2"
        Me.tssCAFFilename_Sep2.Size = New System.Drawing.Size(178, 6)
        '
        'tsmCAF_BrowseFilename
        '
        Me.tsmCAF_BrowseFilename.Name = "tsmCAF_BrowseFilename"
        Me.tsmCAF_BrowseFilename.Size = New System.Drawing.Size(181, 22)
        Me.tsmCAF_BrowseFilename.Text = "Select Filename"
        '
        'ContextMenu_TextColumn
        '
        Me.ContextMenu_TextColumn.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TsmText_Copy, Me.TsmText_Paste, Me.TssText_Sep1, Me.TsmText_ClearSelected, Me.TsmText_ClearAll})
        Me.ContextMenu_TextColumn.Name = "ContextMenu_CAFColumn"
        Me.ContextMenu_TextColumn.Size = New System.Drawing.Size(182, 98)
        '
        'TsmText_Copy
        '
        Me.TsmText_Copy.Image = My.Resources.Resources.Copy_16x
        Me.TsmText_Copy.Name = "TsmText_Copy"
        Me.TsmText_Copy.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.TsmText_Copy.Size = New System.Drawing.Size(181, 22)
        Me.TsmText_Copy.Text = "Copy"
        '
        'TsmText_Paste
        '
        Me.TsmText_Paste.Image = My.Resources.Resources.Paste_16x
        Me.TsmText_Paste.Name = "TsmText_Paste"
        Me.TsmText_Paste.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.V), System.Windows.Forms.Keys)
        Me.TsmText_Paste.Size = New System.Drawing.Size(181, 22)
        Me.TsmText_Paste.Text = "Paste"
        '
        'TssText_Sep1
        '
        Me.TssText_Sep1.Name = "TssText_Sep1"
        Me.TssText_Sep1.Size = New System.Drawing.Size(178, 6)
        '
        'TsmText_ClearSelected
        '
        Me.TsmText_ClearSelected.Name = "TsmText_ClearSelected"
        Me.TsmText_ClearSelected.Size = New System.Drawing.Size(181, 22)
        Me.TsmText_ClearSelected.Text = "Clear selected cell(s)"
        '
        'TsmText_ClearAll
        '
        Me.TsmText_ClearAll.Name = "TsmText_ClearAll"
        Me.TsmText_ClearAll.Size = New System.Drawing.Size(181, 22)
        Me.TsmText_ClearAll.Text = "Clear All"
        '
        'DgvMain_RowIndex
        '
        Me.DgvMain_RowIndex.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.DgvMain_RowIndex.DataPropertyName = "RowIndex"
        Me.DgvMain_RowIndex.Frozen = True
        Me.DgvMain_RowIndex.HeaderText = "#"
        Me.DgvMain_RowIndex.Name = "DgvMain_RowIndex"
        Me.DgvMain_RowIndex.ReadOnly = True
        Me.DgvMain_RowIndex.Width = 38
        '
        'dgvMain_Selected
        '
        Me.dgvMain_Selected.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.dgvMain_Selected.DataPropertyName = "Selected"
        DataGridViewCellStyle59.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle59.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle59.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle59.NullValue = False
        Me.dgvMain_Selected.DefaultCellStyle = DataGridViewCellStyle59
        Me.dgvMain_Selected.HeaderText = "Selected"
        Me.dgvMain_Selected.Name = "dgvMain_Selected"
        Me.dgvMain_Selected.Width = 60
        '
        'dgvMain_Discovered
        '
        Me.dgvMain_Discovered.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.dgvMain_Discovered.DataPropertyName = "Discovered"
        DataGridViewCellStyle60.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle60.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        DataGridViewCellStyle60.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle60.NullValue = False
        Me.dgvMain_Discovered.DefaultCellStyle = DataGridViewCellStyle60
        Me.dgvMain_Discovered.HeaderText = "Discovered"
        Me.dgvMain_Discovered.Name = "dgvMain_Discovered"
        Me.dgvMain_Discovered.ReadOnly = True
        Me.dgvMain_Discovered.Width = 73
        '
        'dgvMain_Status
        '
        Me.dgvMain_Status.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.dgvMain_Status.DataPropertyName = "Status"
        DataGridViewCellStyle61.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.dgvMain_Status.DefaultCellStyle = DataGridViewCellStyle61
        Me.dgvMain_Status.HeaderText = "Status"
        Me.dgvMain_Status.Name = "dgvMain_Status"
        Me.dgvMain_Status.ReadOnly = True
        Me.dgvMain_Status.Width = 65
        '
        'dgvMain_LoadActionDisplay
        '
        Me.dgvMain_LoadActionDisplay.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.dgvMain_LoadActionDisplay.DataPropertyName = "LoadActionDisplay"
        DataGridViewCellStyle62.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.dgvMain_LoadActionDisplay.DefaultCellStyle = DataGridViewCellStyle62
        Me.dgvMain_LoadActionDisplay.HeaderText = "Code to Download"
        Me.dgvMain_LoadActionDisplay.Name = "dgvMain_LoadActionDisplay"
        Me.dgvMain_LoadActionDisplay.ReadOnly = True
        Me.dgvMain_LoadActionDisplay.Visible = False
        Me.dgvMain_LoadActionDisplay.Width = 132
        '
        'DgvMain_Attempt
        '
        Me.DgvMain_Attempt.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        Me.DgvMain_Attempt.DataPropertyName = "Attempt"
        DataGridViewCellStyle63.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.DgvMain_Attempt.DefaultCellStyle = DataGridViewCellStyle63
        Me.DgvMain_Attempt.HeaderText = "Attempt"
        Me.DgvMain_Attempt.Name = "DgvMain_Attempt"
        Me.DgvMain_Attempt.ReadOnly = True
        Me.DgvMain_Attempt.Width = 72
        '
        'dgvMain_DownloadStatus
        '
        Me.dgvMain_DownloadStatus.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.dgvMain_DownloadStatus.DataPropertyName = "DownloadStatus"
        DataGridViewCellStyle64.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.dgvMain_DownloadStatus.DefaultCellStyle = DataGridViewCellStyle64
        Me.dgvMain_DownloadStatus.HeaderText = "Download Status"
        Me.dgvMain_DownloadStatus.MinimumWidth = 200
        Me.dgvMain_DownloadStatus.Name = "dgvMain_DownloadStatus"
        Me.dgvMain_DownloadStatus.ReadOnly = True
        Me.dgvMain_DownloadStatus.Width = 200
        '
        'dgvMain_ComputerName
        '
        Me.dgvMain_ComputerName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.dgvMain_ComputerName.DataPropertyName = "ComputerName"
        DataGridViewCellStyle65.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle65.ForeColor = System.Drawing.Color.Black
        Me.dgvMain_ComputerName.DefaultCellStyle = DataGridViewCellStyle65
        Me.dgvMain_ComputerName.HeaderText = "Computer Name"
        Me.dgvMain_ComputerName.MaxInputLength = 63
        Me.dgvMain_ComputerName.Name = "dgvMain_ComputerName"
        Me.dgvMain_ComputerName.Width = 112
        '
        'dgvMain_SystemName
        '
        Me.dgvMain_SystemName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.dgvMain_SystemName.DataPropertyName = "SystemName"
        DataGridViewCellStyle66.BackColor = System.Drawing.Color.White
        Me.dgvMain_SystemName.DefaultCellStyle = DataGridViewCellStyle66
        Me.dgvMain_SystemName.HeaderText = "System Name"
        Me.dgvMain_SystemName.MaxInputLength = 50
        Me.dgvMain_SystemName.Name = "dgvMain_SystemName"
        Me.dgvMain_SystemName.Width = 99
        '
        'dgvMain_DeviceName
        '
        Me.dgvMain_DeviceName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.dgvMain_DeviceName.DataPropertyName = "DeviceName"
        DataGridViewCellStyle67.BackColor = System.Drawing.Color.White
        Me.dgvMain_DeviceName.DefaultCellStyle = DataGridViewCellStyle67
        Me.dgvMain_DeviceName.HeaderText = "Device Name"
        Me.dgvMain_DeviceName.MaxInputLength = 50
        Me.dgvMain_DeviceName.Name = "dgvMain_DeviceName"
        Me.dgvMain_DeviceName.Width = 96
        '
        'dgvMain_ModelName
        '
        Me.dgvMain_ModelName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.dgvMain_ModelName.DataPropertyName = "ModelName"
        DataGridViewCellStyle68.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        DataGridViewCellStyle68.ForeColor = System.Drawing.Color.Black
        Me.dgvMain_ModelName.DefaultCellStyle = DataGridViewCellStyle68
        Me.dgvMain_ModelName.HeaderText = "Model Name"
        Me.dgvMain_ModelName.Name = "dgvMain_ModelName"
        Me.dgvMain_ModelName.ReadOnly = True
        Me.dgvMain_ModelName.Width = 95
        '
        'dgvMain_ControllerNumber
        '
        Me.dgvMain_ControllerNumber.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCellsExceptHeader
        Me.dgvMain_ControllerNumber.DataPropertyName = "ControllerNumber"
        DataGridViewCellStyle69.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.dgvMain_ControllerNumber.DefaultCellStyle = DataGridViewCellStyle69
        Me.dgvMain_ControllerNumber.HeaderText = "Controller Number"
        Me.dgvMain_ControllerNumber.MaxInputLength = 10
        Me.dgvMain_ControllerNumber.MinimumWidth = 75
        Me.dgvMain_ControllerNumber.Name = "dgvMain_ControllerNumber"
        Me.dgvMain_ControllerNumber.ReadOnly = True
        Me.dgvMain_ControllerNumber.Width = 75
        '
        'dgvMain_InstanceNumber
        '
        Me.dgvMain_InstanceNumber.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCellsExceptHeader
        Me.dgvMain_InstanceNumber.DataPropertyName = "InstanceNumber"
        DataGridViewCellStyle70.BackColor = System.Drawing.Color.White
        Me.dgvMain_InstanceNumber.DefaultCellStyle = DataGridViewCellStyle70
        Me.dgvMain_InstanceNumber.HeaderText = "Instance No. (BACnet ID)"
        Me.dgvMain_InstanceNumber.MaxInputLength = 19
        Me.dgvMain_InstanceNumber.MinimumWidth = 100
        Me.dgvMain_InstanceNumber.Name = "dgvMain_InstanceNumber"
        '
        'dgvMain_MACAddress
        '
        Me.dgvMain_MACAddress.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCellsExceptHeader
        Me.dgvMain_MACAddress.DataPropertyName = "MACAddress"
        DataGridViewCellStyle71.BackColor = System.Drawing.Color.White
        Me.dgvMain_MACAddress.DefaultCellStyle = DataGridViewCellStyle71
        Me.dgvMain_MACAddress.HeaderText = "Device Address"
        Me.dgvMain_MACAddress.MaxInputLength = 3
        Me.dgvMain_MACAddress.MinimumWidth = 75
        Me.dgvMain_MACAddress.Name = "dgvMain_MACAddress"
        Me.dgvMain_MACAddress.ReadOnly = True
        Me.dgvMain_MACAddress.Width = 75
        '
        'dgvMain_CAFfilename
        '
        Me.dgvMain_CAFfilename.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCellsExceptHeader
        Me.dgvMain_CAFfilename.DataPropertyName = "CAFfilename"
        DataGridViewCellStyle72.BackColor = System.Drawing.Color.White
        Me.dgvMain_CAFfilename.DefaultCellStyle = DataGridViewCellStyle72
        Me.dgvMain_CAFfilename.HeaderText = "Resource File (.caf)"
        Me.dgvMain_CAFfilename.MaxInputLength = 255
        Me.dgvMain_CAFfilename.MinimumWidth = 180
        Me.dgvMain_CAFfilename.Name = "dgvMain_CAFfilename"
        Me.dgvMain_CAFfilename.Width = 180
        '
        'dgvMain_BrowseCAFFilename
        '
        Me.dgvMain_BrowseCAFFilename.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        DataGridViewCellStyle73.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle73.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvMain_BrowseCAFFilename.DefaultCellStyle = DataGridViewCellStyle73
        Me.dgvMain_BrowseCAFFilename.HeaderText = ""
        Me.dgvMain_BrowseCAFFilename.Name = "dgvMain_BrowseCAFFilename"
        Me.dgvMain_BrowseCAFFilename.Text = "..."
        Me.dgvMain_BrowseCAFFilename.ToolTipText = "Click here to select a CAF file"
        Me.dgvMain_BrowseCAFFilename.Width = 5
        '
        'dgvMain_DHCPEnabled
        '
        Me.dgvMain_DHCPEnabled.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.dgvMain_DHCPEnabled.DataPropertyName = "DHCPEnabled"
        DataGridViewCellStyle74.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle74.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle74.NullValue = False
        Me.dgvMain_DHCPEnabled.DefaultCellStyle = DataGridViewCellStyle74
        Me.dgvMain_DHCPEnabled.HeaderText = "DHCP Enabled"
        Me.dgvMain_DHCPEnabled.Name = "dgvMain_DHCPEnabled"
        Me.dgvMain_DHCPEnabled.Width = 86
        '
        'dgvMain_IPAddress
        '
        Me.dgvMain_IPAddress.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.dgvMain_IPAddress.DataPropertyName = "IPAddress"
        DataGridViewCellStyle75.BackColor = System.Drawing.Color.White
        Me.dgvMain_IPAddress.DefaultCellStyle = DataGridViewCellStyle75
        Me.dgvMain_IPAddress.HeaderText = "IP Address"
        Me.dgvMain_IPAddress.MaxInputLength = 15
        Me.dgvMain_IPAddress.Name = "dgvMain_IPAddress"
        Me.dgvMain_IPAddress.Width = 82
        '
        'dgvMain_IPMask
        '
        Me.dgvMain_IPMask.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.dgvMain_IPMask.DataPropertyName = "IPMask"
        DataGridViewCellStyle76.BackColor = System.Drawing.Color.White
        Me.dgvMain_IPMask.DefaultCellStyle = DataGridViewCellStyle76
        Me.dgvMain_IPMask.HeaderText = "IP Mask"
        Me.dgvMain_IPMask.MaxInputLength = 15
        Me.dgvMain_IPMask.Name = "dgvMain_IPMask"
        Me.dgvMain_IPMask.Width = 69
        '
        'dgvMain_IPRouter
        '
        Me.dgvMain_IPRouter.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.dgvMain_IPRouter.DataPropertyName = "IPRouter"
        DataGridViewCellStyle77.BackColor = System.Drawing.Color.White
        Me.dgvMain_IPRouter.DefaultCellStyle = DataGridViewCellStyle77
        Me.dgvMain_IPRouter.HeaderText = "IP Router"
        Me.dgvMain_IPRouter.MaxInputLength = 15
        Me.dgvMain_IPRouter.Name = "dgvMain_IPRouter"
        Me.dgvMain_IPRouter.Width = 76
        '
        'dgvMain_ActivateAfterTransfer
        '
        Me.dgvMain_ActivateAfterTransfer.DataPropertyName = "ActivateAfterTransfer"
        DataGridViewCellStyle78.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle78.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle78.NullValue = False
        Me.dgvMain_ActivateAfterTransfer.DefaultCellStyle = DataGridViewCellStyle78
        Me.dgvMain_ActivateAfterTransfer.HeaderText = "Activate After Transfer"
        Me.dgvMain_ActivateAfterTransfer.Name = "dgvMain_ActivateAfterTransfer"
        '
        'dgvMain_EnableLogicWhenActivated
        '
        Me.dgvMain_EnableLogicWhenActivated.DataPropertyName = "EnableLogicWhenActivated"
        DataGridViewCellStyle79.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle79.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle79.NullValue = False
        Me.dgvMain_EnableLogicWhenActivated.DefaultCellStyle = DataGridViewCellStyle79
        Me.dgvMain_EnableLogicWhenActivated.HeaderText = "Enable Logic When Activated"
        Me.dgvMain_EnableLogicWhenActivated.Name = "dgvMain_EnableLogicWhenActivated"
        '
        'dgvMain_BootCodeVersion
        '
        Me.dgvMain_BootCodeVersion.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCellsExceptHeader
        Me.dgvMain_BootCodeVersion.DataPropertyName = "BootCodeVersion"
        DataGridViewCellStyle80.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.dgvMain_BootCodeVersion.DefaultCellStyle = DataGridViewCellStyle80
        Me.dgvMain_BootCodeVersion.HeaderText = "Boot Code Version"
        Me.dgvMain_BootCodeVersion.MinimumWidth = 100
        Me.dgvMain_BootCodeVersion.Name = "dgvMain_BootCodeVersion"
        Me.dgvMain_BootCodeVersion.ReadOnly = True
        '
        'dgvMain_MainCodeVersion
        '
        Me.dgvMain_MainCodeVersion.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCellsExceptHeader
        Me.dgvMain_MainCodeVersion.DataPropertyName = "MainCodeVersion"
        DataGridViewCellStyle81.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.dgvMain_MainCodeVersion.DefaultCellStyle = DataGridViewCellStyle81
        Me.dgvMain_MainCodeVersion.HeaderText = "Main Code Version"
        Me.dgvMain_MainCodeVersion.MinimumWidth = 100
        Me.dgvMain_MainCodeVersion.Name = "dgvMain_MainCodeVersion"
        Me.dgvMain_MainCodeVersion.ReadOnly = True
        '
        'dgvMain_ForceBootDownload
        '
        Me.dgvMain_ForceBootDownload.DataPropertyName = "ForceBootDownload"
        DataGridViewCellStyle82.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle82.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle82.NullValue = False
        Me.dgvMain_ForceBootDownload.DefaultCellStyle = DataGridViewCellStyle82
        Me.dgvMain_ForceBootDownload.HeaderText = "Boot Code Download"
        Me.dgvMain_ForceBootDownload.Name = "dgvMain_ForceBootDownload"
        '
        'dgvMain_ForceMainDownload
        '
        Me.dgvMain_ForceMainDownload.DataPropertyName = "ForceMainDownload"
        DataGridViewCellStyle83.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle83.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle83.NullValue = False
        Me.dgvMain_ForceMainDownload.DefaultCellStyle = DataGridViewCellStyle83
        Me.dgvMain_ForceMainDownload.HeaderText = "Main Code Download"
        Me.dgvMain_ForceMainDownload.Name = "dgvMain_ForceMainDownload"
        '
        'dgvMain_BootDownloadLocked
        '
        Me.dgvMain_BootDownloadLocked.DataPropertyName = "BootDownloadLocked"
        Me.dgvMain_BootDownloadLocked.HeaderText = "BootDownloadLocked"
        Me.dgvMain_BootDownloadLocked.Name = "dgvMain_BootDownloadLocked"
        Me.dgvMain_BootDownloadLocked.ReadOnly = True
        Me.dgvMain_BootDownloadLocked.Visible = False
        '
        'dgvMain_MainDownloadLocked
        '
        Me.dgvMain_MainDownloadLocked.DataPropertyName = "MainDownloadLocked"
        Me.dgvMain_MainDownloadLocked.HeaderText = "MainDownloadLocked"
        Me.dgvMain_MainDownloadLocked.Name = "dgvMain_MainDownloadLocked"
        Me.dgvMain_MainDownloadLocked.ReadOnly = True
        Me.dgvMain_MainDownloadLocked.Visible = False
        '
        'dgvMain_CmdAction
        '
        Me.dgvMain_CmdAction.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.dgvMain_CmdAction.DataPropertyName = "CmdAction"
        Me.dgvMain_CmdAction.HeaderText = "Select Commands"
        Me.dgvMain_CmdAction.Name = "dgvMain_CmdAction"
        Me.dgvMain_CmdAction.Width = 102
        '
        'FrmDeviceList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1008, 629)
        Me.Controls.Add(Me.tlpMain)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "FrmDeviceList"
        Me.Text = TRANSLATE_CONTEXT
        Me.tlpMain.ResumeLayout(False)
        Me.tlpMain.PerformLayout()
        Me.tsMain.ResumeLayout(False)
        Me.tsMain.PerformLayout()
        CType(Me.dgvMain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DeviceList_BS, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Utils_DS, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tlpBottomLine1.ResumeLayout(False)
        Me.tlpBottomLine1.PerformLayout()
        Me.ContextMenu_BoolColumn.ResumeLayout(False)
        Me.ContextMenu_CAFColumn.ResumeLayout(False)
        Me.ContextMenu_TextColumn.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
