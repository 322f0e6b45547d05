Partial Class FrmMain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMain))
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
        Me.prbProgress = New System.Windows.Forms.ProgressBar()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.tlpBotton = New System.Windows.Forms.TableLayoutPanel()
        Me.btnPrevious = New System.Windows.Forms.Button()
        Me.btnNext = New System.Windows.Forms.Button()
        Me.tlpProgress = New System.Windows.Forms.TableLayoutPanel()
        Me.picResult = New System.Windows.Forms.PictureBox()
        Me.btnShowLog = New System.Windows.Forms.Button()
        Me.lblDownloadCancelled = New System.Windows.Forms.Label()
        Me.picWarning = New System.Windows.Forms.PictureBox()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.ssStatusLabel = New System.Windows.Forms.Label()
        Me.BtnDownload = New System.Windows.Forms.Button()
        Me.btnReadAttribute = New System.Windows.Forms.Button()
        Me.btnWriteAttribute = New System.Windows.Forms.Button()
        Me.BtnUpload = New System.Windows.Forms.Button()
        Me.BtnOnlineCommand = New System.Windows.Forms.Button()
        Me.msMain = New System.Windows.Forms.MenuStrip()
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFilePreference = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileSep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuFileExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEdit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEditDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAdmin = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAdminViewDefinition = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpLicensing = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpSep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuHelpReleaseHistory = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpShowUserManual = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpSep2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuHelpAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTest = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestCheckSpecialChars = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowCAFObjectSelectorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestClipboard = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestNoLicenseDialog = New System.Windows.Forms.ToolStripMenuItem()
        Me.bgwConnection = New System.ComponentModel.BackgroundWorker()
        Me.tmrRefreshUI = New System.Windows.Forms.Timer(Me.components)
        Me.bgwDisconnect = New System.ComponentModel.BackgroundWorker()
        Me.bgwStartDeviceDiscoveryRequest = New System.ComponentModel.BackgroundWorker()
        Me.bgwGetDiscoveredDeviceList = New System.ComponentModel.BackgroundWorker()
        Me.bgwDownload = New System.ComponentModel.BackgroundWorker()
        Me.bgwGetControllerInfo = New System.ComponentModel.BackgroundWorker()
        Me.BgwGetDownloadActions = New System.ComponentModel.BackgroundWorker()
        Me.bgwGetControllerPackage = New System.ComponentModel.BackgroundWorker()
        Me.tmrShowReleaseHistory = New System.Windows.Forms.Timer(Me.components)
        Me.bgwSetInstanceNumber = New System.ComponentModel.BackgroundWorker()
        Me.tmrRefreshDownloadStatus = New System.Windows.Forms.Timer(Me.components)
        Me.bgwCheckCommandStatus = New System.ComponentModel.BackgroundWorker()
        Me.bgwGetSupervisoryList = New System.ComponentModel.BackgroundWorker()
        Me.bgwGetTrunkList = New System.ComponentModel.BackgroundWorker()
        Me.ErrorProvider = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.bgwReadAttribute = New System.ComponentModel.BackgroundWorker()
        Me.bgwWriteAttribute = New System.ComponentModel.BackgroundWorker()
        Me.BgwCancelDownload = New System.ComponentModel.BackgroundWorker()
        Me.TmrCancelGetDowloadingActions = New System.Windows.Forms.Timer(Me.components)
        Me.BgwMulticastDownload = New System.ComponentModel.BackgroundWorker()
        Me.BgwLoadPackages = New System.ComponentModel.BackgroundWorker()
        Me.BgwCalculatePlan = New System.ComponentModel.BackgroundWorker()
        Me.BgwBuildControllerList = New System.ComponentModel.BackgroundWorker()
        Me.BgwSetDHCPEnabled = New System.ComponentModel.BackgroundWorker()
        Me.BgwGetDiscoveredDeviceInfo = New System.ComponentModel.BackgroundWorker()
        Me.BgwUpdateInstanceNumber = New System.ComponentModel.BackgroundWorker()
        Me.BgwRefreshGridAfterUpdate = New System.ComponentModel.BackgroundWorker()
        Me.bgwApplyCommand = New System.ComponentModel.BackgroundWorker()
        Me.TmrCheckResult = New System.Windows.Forms.Timer(Me.components)
        Me.TmrKeepAwake = New System.Windows.Forms.Timer(Me.components)
        Me.TmrRecoverProcess = New System.Windows.Forms.Timer(Me.components)
        Me.TmrRecoverProcess2 = New System.Windows.Forms.Timer(Me.components)
        Me.ntabMain = New SolreTra.APLT.clsNoTabControl()
        Me.tpgStep0 = New System.Windows.Forms.TabPage()
        Me.tlpStep0 = New System.Windows.Forms.TableLayoutPanel()
        Me.grbToolMode = New System.Windows.Forms.GroupBox()
        Me.tlpToolMode = New System.Windows.Forms.TableLayoutPanel()
        Me.RabMode_TransferToDevice = New System.Windows.Forms.RadioButton()
        Me.RabMode_ReadWriteAttr = New System.Windows.Forms.RadioButton()
        Me.RabMode_TransferToComputer = New System.Windows.Forms.RadioButton()
        Me.RabMode_OnlineCommand = New System.Windows.Forms.RadioButton()
        Me.slpMain = New System.Windows.Forms.SplitContainer()
        Me.grbLeftPanel = New System.Windows.Forms.GroupBox()
        Me.panLeftPanel = New System.Windows.Forms.Panel()
        Me.tlpLeftPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.rabDirectEthernet = New System.Windows.Forms.RadioButton()
        Me.rabBluetooth = New System.Windows.Forms.RadioButton()
        Me.rabZigBee = New System.Windows.Forms.RadioButton()
        Me.rabNxEPassthru = New System.Windows.Forms.RadioButton()
        Me.rabBACnetRouter = New System.Windows.Forms.RadioButton()
        Me.grbRightPanel = New System.Windows.Forms.GroupBox()
        Me.ntabConnectionParams = New SolreTra.APLT.clsNoTabControl()
        Me.tpgDirectEthernet = New System.Windows.Forms.TabPage()
        Me.tlpDirectEthernet = New System.Windows.Forms.TableLayoutPanel()
        Me.lblDirectEthernet_UDPPort = New System.Windows.Forms.Label()
        Me.txtDirectEthernet_UDPPort = New System.Windows.Forms.TextBox()
        Me.lblDirectEthernet_NetworkInterface = New System.Windows.Forms.Label()
        Me.cmbDirectEthernet_NetworkInterface = New System.Windows.Forms.ComboBox()
        Me.tpgNxEPassthru = New System.Windows.Forms.TabPage()
        Me.tlpNxEPassthru = New System.Windows.Forms.TableLayoutPanel()
        Me.lblNxEPassthru_HostName = New System.Windows.Forms.Label()
        Me.lblNxEPassthru_UserName = New System.Windows.Forms.Label()
        Me.txtNxEPassthru_UserName = New System.Windows.Forms.TextBox()
        Me.lblNxEPassthru_Password = New System.Windows.Forms.Label()
        Me.txtNxEPassthru_Password = New System.Windows.Forms.TextBox()
        Me.btnNxEPassthru_Login = New System.Windows.Forms.Button()
        Me.lblNxEPassthru_SupervDevice = New System.Windows.Forms.Label()
        Me.cmbNxEPassthru_SupervDevice = New System.Windows.Forms.ComboBox()
        Me.lblNxEPassthru_Trunk = New System.Windows.Forms.Label()
        Me.cmbNxEPassthru_Trunk = New System.Windows.Forms.ComboBox()
        Me.btnNxEPassthru_HostName_Lookup = New System.Windows.Forms.Button()
        Me.cmbNxEPassthru_HostName = New System.Windows.Forms.ComboBox()
        Me.prbNxEPassthru_LoginProgress = New System.Windows.Forms.ProgressBar()
        Me.tpgBluetooth = New System.Windows.Forms.TabPage()
        Me.tlpBluetooth = New System.Windows.Forms.TableLayoutPanel()
        Me.lblBluetooth_BaudRate = New System.Windows.Forms.Label()
        Me.cmbBluetooth_BaudRate = New System.Windows.Forms.ComboBox()
        Me.lblBluetooth_COMPort = New System.Windows.Forms.Label()
        Me.cmbBluetooth_COMPort = New System.Windows.Forms.TextBox()
        Me.tpgBACnetRouter = New System.Windows.Forms.TabPage()
        Me.tlpBACnetRouter = New System.Windows.Forms.TableLayoutPanel()
        Me.lblBACnetRouter_Address = New System.Windows.Forms.Label()
        Me.tlpBACnetRouter_Address = New System.Windows.Forms.TableLayoutPanel()
        Me.txtBACnetRouter_AddressByte1 = New System.Windows.Forms.TextBox()
        Me.txtBACnetRouter_AddressByte2 = New System.Windows.Forms.TextBox()
        Me.txtBACnetRouter_AddressByte3 = New System.Windows.Forms.TextBox()
        Me.lblBACnetRouter_AddressDot1 = New System.Windows.Forms.Label()
        Me.lblBACnetRouter_AddressDot2 = New System.Windows.Forms.Label()
        Me.lblBACnetRouter_AddressDot3 = New System.Windows.Forms.Label()
        Me.txtBACnetRouter_AddressByte4 = New System.Windows.Forms.TextBox()
        Me.btnSetMAPDefault = New System.Windows.Forms.Button()
        Me.lblBACnetRouter_UDPPort = New System.Windows.Forms.Label()
        Me.txtBACnetRouter_UDPPort = New System.Windows.Forms.TextBox()
        Me.lblBACnetRouter_NetworkNumber = New System.Windows.Forms.Label()
        Me.txtBACnetRouter_NetworkNumber = New System.Windows.Forms.TextBox()
        Me.lblBACnetRouter_NetworkInterface = New System.Windows.Forms.Label()
        Me.cmbBACnetRouter_NetworkInterface = New System.Windows.Forms.ComboBox()
        Me.tpgZigBee = New System.Windows.Forms.TabPage()
        Me.tlpZigBee = New System.Windows.Forms.TableLayoutPanel()
        Me.lblZigBee_PANOffset = New System.Windows.Forms.Label()
        Me.txtZigBee_PANOffset = New System.Windows.Forms.TextBox()
        Me.tpgStep1 = New System.Windows.Forms.TabPage()
        Me.tpgStep2 = New System.Windows.Forms.TabPage()
        Me.tlpMain.SuspendLayout()
        Me.tlpBotton.SuspendLayout()
        Me.tlpProgress.SuspendLayout()
        CType(Me.picResult, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picWarning, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.msMain.SuspendLayout()
        CType(Me.ErrorProvider, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ntabMain.SuspendLayout()
        Me.tpgStep0.SuspendLayout()
        Me.tlpStep0.SuspendLayout()
        Me.grbToolMode.SuspendLayout()
        Me.tlpToolMode.SuspendLayout()
        CType(Me.slpMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.slpMain.Panel1.SuspendLayout()
        Me.slpMain.Panel2.SuspendLayout()
        Me.slpMain.SuspendLayout()
        Me.grbLeftPanel.SuspendLayout()
        Me.panLeftPanel.SuspendLayout()
        Me.tlpLeftPanel.SuspendLayout()
        Me.grbRightPanel.SuspendLayout()
        Me.ntabConnectionParams.SuspendLayout()
        Me.tpgDirectEthernet.SuspendLayout()
        Me.tlpDirectEthernet.SuspendLayout()
        Me.tpgNxEPassthru.SuspendLayout()
        Me.tlpNxEPassthru.SuspendLayout()
        Me.tpgBluetooth.SuspendLayout()
        Me.tlpBluetooth.SuspendLayout()
        Me.tpgBACnetRouter.SuspendLayout()
        Me.tlpBACnetRouter.SuspendLayout()
        Me.tlpBACnetRouter_Address.SuspendLayout()
        Me.tpgZigBee.SuspendLayout()
        Me.tlpZigBee.SuspendLayout()
        Me.SuspendLayout()
        '
        'tlpMain
        '
        Me.tlpMain.ColumnCount = 1
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.Controls.Add(Me.prbProgress, 0, 4)
        Me.tlpMain.Controls.Add(Me.lblTitle, 0, 1)
        Me.tlpMain.Controls.Add(Me.ntabMain, 0, 3)
        Me.tlpMain.Controls.Add(Me.tlpBotton, 0, 5)
        Me.tlpMain.Controls.Add(Me.msMain, 0, 0)
        Me.tlpMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMain.Location = New System.Drawing.Point(0, 0)
        Me.tlpMain.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tlpMain.Name = "tlpMain"
        Me.tlpMain.RowCount = 7
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.tlpMain.Size = New System.Drawing.Size(1187, 637)
        Me.tlpMain.TabIndex = 0
        '
        'prbProgress
        '
        Me.prbProgress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.prbProgress.Location = New System.Drawing.Point(3, 560)
        Me.prbProgress.MarqueeAnimationSpeed = 200
        Me.prbProgress.Name = "prbProgress"
        Me.prbProgress.Size = New System.Drawing.Size(1181, 14)
        Me.prbProgress.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        Me.prbProgress.TabIndex = 0
        Me.prbProgress.Visible = False
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.BackColor = System.Drawing.Color.Navy
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitle.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.White
        Me.lblTitle.Location = New System.Drawing.Point(2, 27)
        Me.lblTitle.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.lblTitle.MinimumSize = New System.Drawing.Size(0, 29)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(1183, 29)
        Me.lblTitle.TabIndex = 4
        Me.lblTitle.Text = "Connection"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tlpBotton
        '
        Me.tlpBotton.AutoSize = True
        Me.tlpBotton.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpBotton.ColumnCount = 10
        Me.tlpBotton.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpBotton.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpBotton.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpBotton.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpBotton.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpBotton.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpBotton.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpBotton.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpBotton.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpBotton.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpBotton.Controls.Add(Me.btnPrevious, 1, 0)
        Me.tlpBotton.Controls.Add(Me.btnNext, 2, 0)
        Me.tlpBotton.Controls.Add(Me.tlpProgress, 9, 0)
        Me.tlpBotton.Controls.Add(Me.btnCancel, 8, 0)
        Me.tlpBotton.Controls.Add(Me.ssStatusLabel, 0, 0)
        Me.tlpBotton.Controls.Add(Me.BtnDownload, 3, 0)
        Me.tlpBotton.Controls.Add(Me.btnReadAttribute, 5, 0)
        Me.tlpBotton.Controls.Add(Me.btnWriteAttribute, 6, 0)
        Me.tlpBotton.Controls.Add(Me.BtnUpload, 4, 0)
        Me.tlpBotton.Controls.Add(Me.BtnOnlineCommand, 7, 0)
        Me.tlpBotton.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpBotton.Location = New System.Drawing.Point(0, 577)
        Me.tlpBotton.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpBotton.Name = "tlpBotton"
        Me.tlpBotton.RowCount = 1
        Me.tlpBotton.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.tlpBotton.Size = New System.Drawing.Size(1187, 50)
        Me.tlpBotton.TabIndex = 2
        '
        'btnPrevious
        '
        Me.btnPrevious.AutoSize = True
        Me.btnPrevious.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnPrevious.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnPrevious.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPrevious.Location = New System.Drawing.Point(236, 3)
        Me.btnPrevious.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnPrevious.MinimumSize = New System.Drawing.Size(85, 35)
        Me.btnPrevious.Name = "btnPrevious"
        Me.btnPrevious.Size = New System.Drawing.Size(85, 44)
        Me.btnPrevious.TabIndex = 0
        Me.btnPrevious.Text = "&Previous"
        Me.btnPrevious.UseVisualStyleBackColor = True
        '
        'btnNext
        '
        Me.btnNext.AutoSize = True
        Me.btnNext.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnNext.Enabled = False
        Me.btnNext.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnNext.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnNext.Location = New System.Drawing.Point(325, 3)
        Me.btnNext.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnNext.MinimumSize = New System.Drawing.Size(85, 35)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.Size = New System.Drawing.Size(85, 44)
        Me.btnNext.TabIndex = 1
        Me.btnNext.Text = "&Next"
        Me.btnNext.UseVisualStyleBackColor = True
        '
        'tlpProgress
        '
        Me.tlpProgress.AutoSize = True
        Me.tlpProgress.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpProgress.ColumnCount = 6
        Me.tlpProgress.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpProgress.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpProgress.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpProgress.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpProgress.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpProgress.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpProgress.Controls.Add(Me.picResult, 2, 0)
        Me.tlpProgress.Controls.Add(Me.btnShowLog, 4, 0)
        Me.tlpProgress.Controls.Add(Me.lblDownloadCancelled, 1, 0)
        Me.tlpProgress.Controls.Add(Me.picWarning, 3, 0)
        Me.tlpProgress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpProgress.Location = New System.Drawing.Point(955, 3)
        Me.tlpProgress.Name = "tlpProgress"
        Me.tlpProgress.RowCount = 1
        Me.tlpProgress.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpProgress.Size = New System.Drawing.Size(229, 44)
        Me.tlpProgress.TabIndex = 5
        '
        'picResult
        '
        Me.picResult.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picResult.Image = My.Resources.Resources.Success2_24
        Me.picResult.Location = New System.Drawing.Point(81, 0)
        Me.picResult.Margin = New System.Windows.Forms.Padding(0)
        Me.picResult.Name = "picResult"
        Me.picResult.Size = New System.Drawing.Size(40, 44)
        Me.picResult.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picResult.TabIndex = 1
        Me.picResult.TabStop = False
        Me.picResult.Visible = False
        '
        'btnShowLog
        '
        Me.btnShowLog.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnShowLog.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnShowLog.Image = My.Resources.Resources.log_file_jalberio_cyan1
        Me.btnShowLog.Location = New System.Drawing.Point(168, 3)
        Me.btnShowLog.Name = "btnShowLog"
        Me.btnShowLog.Size = New System.Drawing.Size(35, 38)
        Me.btnShowLog.TabIndex = 2
        Me.btnShowLog.UseVisualStyleBackColor = True
        '
        'lblDownloadCancelled
        '
        Me.lblDownloadCancelled.AutoEllipsis = True
        Me.lblDownloadCancelled.AutoSize = True
        Me.lblDownloadCancelled.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDownloadCancelled.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDownloadCancelled.ForeColor = System.Drawing.Color.Red
        Me.lblDownloadCancelled.Location = New System.Drawing.Point(26, 3)
        Me.lblDownloadCancelled.Margin = New System.Windows.Forms.Padding(3)
        Me.lblDownloadCancelled.Name = "lblDownloadCancelled"
        Me.lblDownloadCancelled.Size = New System.Drawing.Size(52, 38)
        Me.lblDownloadCancelled.TabIndex = 3
        Me.lblDownloadCancelled.Text = "Cancelled"
        Me.lblDownloadCancelled.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblDownloadCancelled.Visible = False
        '
        'picWarning
        '
        Me.picWarning.BackColor = System.Drawing.SystemColors.Control
        Me.picWarning.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picWarning.Image = My.Resources.Resources.warning
        Me.picWarning.Location = New System.Drawing.Point(121, 0)
        Me.picWarning.Margin = New System.Windows.Forms.Padding(0)
        Me.picWarning.Name = "picWarning"
        Me.picWarning.Size = New System.Drawing.Size(44, 44)
        Me.picWarning.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picWarning.TabIndex = 4
        Me.picWarning.TabStop = False
        Me.picWarning.Visible = False
        '
        'btnCancel
        '
        Me.btnCancel.AutoSize = True
        Me.btnCancel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancel.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.Location = New System.Drawing.Point(865, 3)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnCancel.MinimumSize = New System.Drawing.Size(85, 35)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(85, 44)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "&Exit"
        Me.btnCancel.UseVisualStyleBackColor = True
        Me.btnCancel.Visible = False
        '
        'ssStatusLabel
        '
        Me.ssStatusLabel.AutoSize = True
        Me.ssStatusLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ssStatusLabel.Font = New System.Drawing.Font("Arial Narrow", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ssStatusLabel.Location = New System.Drawing.Point(3, 3)
        Me.ssStatusLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.ssStatusLabel.Name = "ssStatusLabel"
        Me.ssStatusLabel.Size = New System.Drawing.Size(228, 44)
        Me.ssStatusLabel.TabIndex = 4
        Me.ssStatusLabel.Text = "<status>"
        Me.ssStatusLabel.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'BtnDownload
        '
        Me.BtnDownload.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnDownload.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnDownload.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnDownload.Image = My.Resources.Resources.download174_32_jcicyan
        Me.BtnDownload.Location = New System.Drawing.Point(414, 3)
        Me.BtnDownload.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnDownload.MinimumSize = New System.Drawing.Size(85, 35)
        Me.BtnDownload.Name = "BtnDownload"
        Me.BtnDownload.Size = New System.Drawing.Size(85, 44)
        Me.BtnDownload.TabIndex = 2
        Me.BtnDownload.UseVisualStyleBackColor = True
        '
        'btnReadAttribute
        '
        Me.btnReadAttribute.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnReadAttribute.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnReadAttribute.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnReadAttribute.Location = New System.Drawing.Point(593, 3)
        Me.btnReadAttribute.MinimumSize = New System.Drawing.Size(85, 35)
        Me.btnReadAttribute.Name = "btnReadAttribute"
        Me.btnReadAttribute.Size = New System.Drawing.Size(85, 44)
        Me.btnReadAttribute.TabIndex = 6
        Me.btnReadAttribute.Text = "Read Attributes"
        Me.btnReadAttribute.UseVisualStyleBackColor = True
        '
        'btnWriteAttribute
        '
        Me.btnWriteAttribute.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnWriteAttribute.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnWriteAttribute.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnWriteAttribute.Location = New System.Drawing.Point(684, 3)
        Me.btnWriteAttribute.MinimumSize = New System.Drawing.Size(85, 35)
        Me.btnWriteAttribute.Name = "btnWriteAttribute"
        Me.btnWriteAttribute.Size = New System.Drawing.Size(85, 44)
        Me.btnWriteAttribute.TabIndex = 7
        Me.btnWriteAttribute.Text = "Write Attributes"
        Me.btnWriteAttribute.UseVisualStyleBackColor = True
        '
        'BtnUpload
        '
        Me.BtnUpload.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnUpload.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnUpload.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnUpload.Image = My.Resources.Resources.Upload
        Me.BtnUpload.Location = New System.Drawing.Point(503, 3)
        Me.BtnUpload.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.BtnUpload.MinimumSize = New System.Drawing.Size(85, 35)
        Me.BtnUpload.Name = "BtnUpload"
        Me.BtnUpload.Size = New System.Drawing.Size(85, 44)
        Me.BtnUpload.TabIndex = 2
        Me.BtnUpload.UseVisualStyleBackColor = True
        '
        'BtnOnlineCommand
        '
        Me.BtnOnlineCommand.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnOnlineCommand.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnOnlineCommand.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnOnlineCommand.Location = New System.Drawing.Point(775, 3)
        Me.BtnOnlineCommand.Name = "BtnOnlineCommand"
        Me.BtnOnlineCommand.Size = New System.Drawing.Size(85, 44)
        Me.BtnOnlineCommand.TabIndex = 8
        Me.BtnOnlineCommand.Text = "Apply Commands"
        Me.BtnOnlineCommand.UseVisualStyleBackColor = True
        '
        'msMain
        '
        Me.msMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.msMain.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.msMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuEdit, Me.mnuAdmin, Me.mnuHelp, Me.mnuTest})
        Me.msMain.Location = New System.Drawing.Point(0, 0)
        Me.msMain.Name = "msMain"
        Me.msMain.Size = New System.Drawing.Size(1187, 24)
        Me.msMain.TabIndex = 5
        Me.msMain.Text = "MenuStrip1"
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFilePreference, Me.mnuFileSep1, Me.mnuFileExit})
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Size = New System.Drawing.Size(37, 20)
        Me.mnuFile.Text = "&File"
        '
        'mnuFilePreference
        '
        Me.mnuFilePreference.Image = My.Resources.Resources.Settings_small
        Me.mnuFilePreference.Name = "mnuFilePreference"
        Me.mnuFilePreference.Size = New System.Drawing.Size(148, 26)
        Me.mnuFilePreference.Text = "&Preferences..."
        '
        'mnuFileSep1
        '
        Me.mnuFileSep1.Name = "mnuFileSep1"
        Me.mnuFileSep1.Size = New System.Drawing.Size(145, 6)
        '
        'mnuFileExit
        '
        Me.mnuFileExit.Name = "mnuFileExit"
        Me.mnuFileExit.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.F4), System.Windows.Forms.Keys)
        Me.mnuFileExit.Size = New System.Drawing.Size(148, 26)
        Me.mnuFileExit.Text = "Exit"
        '
        'mnuEdit
        '
        Me.mnuEdit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuEditDelete})
        Me.mnuEdit.Name = "mnuEdit"
        Me.mnuEdit.Size = New System.Drawing.Size(39, 20)
        Me.mnuEdit.Text = "&Edit"
        '
        'mnuEditDelete
        '
        Me.mnuEditDelete.Name = "mnuEditDelete"
        Me.mnuEditDelete.Size = New System.Drawing.Size(107, 22)
        Me.mnuEditDelete.Text = "Delete"
        '
        'mnuAdmin
        '
        Me.mnuAdmin.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAdminViewDefinition})
        Me.mnuAdmin.Name = "mnuAdmin"
        Me.mnuAdmin.Size = New System.Drawing.Size(89, 20)
        Me.mnuAdmin.Text = "&Custom View"
        '
        'mnuAdminViewDefinition
        '
        Me.mnuAdminViewDefinition.Name = "mnuAdminViewDefinition"
        Me.mnuAdminViewDefinition.Size = New System.Drawing.Size(154, 22)
        Me.mnuAdminViewDefinition.Text = "&View Definition"
        '
        'mnuHelp
        '
        Me.mnuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuHelpLicensing, Me.mnuHelpSep1, Me.mnuHelpReleaseHistory, Me.mnuHelpShowUserManual, Me.mnuHelpSep2, Me.mnuHelpAbout})
        Me.mnuHelp.Name = "mnuHelp"
        Me.mnuHelp.Size = New System.Drawing.Size(44, 20)
        Me.mnuHelp.Text = "&Help"
        '
        'mnuHelpLicensing
        '
        Me.mnuHelpLicensing.Name = "mnuHelpLicensing"
        Me.mnuHelpLicensing.Size = New System.Drawing.Size(172, 22)
        Me.mnuHelpLicensing.Text = "Activation"
        '
        'mnuHelpSep1
        '
        Me.mnuHelpSep1.Name = "mnuHelpSep1"
        Me.mnuHelpSep1.Size = New System.Drawing.Size(169, 6)
        '
        'mnuHelpReleaseHistory
        '
        Me.mnuHelpReleaseHistory.Name = "mnuHelpReleaseHistory"
        Me.mnuHelpReleaseHistory.Size = New System.Drawing.Size(172, 22)
        Me.mnuHelpReleaseHistory.Text = "Release History"
        '
        'mnuHelpShowUserManual
        '
        Me.mnuHelpShowUserManual.Name = "mnuHelpShowUserManual"
        Me.mnuHelpShowUserManual.Size = New System.Drawing.Size(172, 22)
        Me.mnuHelpShowUserManual.Text = "Show User Manual"
        '
        'mnuHelpSep2
        '
        Me.mnuHelpSep2.Name = "mnuHelpSep2"
        Me.mnuHelpSep2.Size = New System.Drawing.Size(169, 6)
        '
        'mnuHelpAbout
        '
        Me.mnuHelpAbout.Name = "mnuHelpAbout"
        Me.mnuHelpAbout.Size = New System.Drawing.Size(172, 22)
        Me.mnuHelpAbout.Text = "About APLT"
        '
        'mnuTest
        '
        Me.mnuTest.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuTestCheckSpecialChars, Me.ShowCAFObjectSelectorToolStripMenuItem, Me.mnuTestClipboard, Me.mnuTestNoLicenseDialog})
        Me.mnuTest.Name = "mnuTest"
        Me.mnuTest.Size = New System.Drawing.Size(39, 20)
        Me.mnuTest.Text = "Test"
        Me.mnuTest.Visible = False
        '
        'mnuTestCheckSpecialChars
        '
        Me.mnuTestCheckSpecialChars.Name = "mnuTestCheckSpecialChars"
        Me.mnuTestCheckSpecialChars.Size = New System.Drawing.Size(211, 22)
        Me.mnuTestCheckSpecialChars.Text = "Check Special Chars"
        '
        'ShowCAFObjectSelectorToolStripMenuItem
        '
        Me.ShowCAFObjectSelectorToolStripMenuItem.Name = "ShowCAFObjectSelectorToolStripMenuItem"
        Me.ShowCAFObjectSelectorToolStripMenuItem.Size = New System.Drawing.Size(211, 22)
        Me.ShowCAFObjectSelectorToolStripMenuItem.Text = "Show CAF Object Selector"
        '
        'mnuTestClipboard
        '
        Me.mnuTestClipboard.Name = "mnuTestClipboard"
        Me.mnuTestClipboard.Size = New System.Drawing.Size(211, 22)
        Me.mnuTestClipboard.Text = "Call the Clipboard"
        '
        'mnuTestNoLicenseDialog
        '
        Me.mnuTestNoLicenseDialog.Name = "mnuTestNoLicenseDialog"
        Me.mnuTestNoLicenseDialog.Size = New System.Drawing.Size(211, 22)
        Me.mnuTestNoLicenseDialog.Text = "Show No License dialog"
        '
        'bgwConnection
        '
        Me.bgwConnection.WorkerSupportsCancellation = True
        '
        'tmrRefreshUI
        '
        Me.tmrRefreshUI.Interval = 1000
        '
        'bgwDisconnect
        '
        Me.bgwDisconnect.WorkerSupportsCancellation = True
        '
        'bgwStartDeviceDiscoveryRequest
        '
        Me.bgwStartDeviceDiscoveryRequest.WorkerSupportsCancellation = True
        '
        'bgwGetDiscoveredDeviceList
        '
        Me.bgwGetDiscoveredDeviceList.WorkerSupportsCancellation = True
        '
        'bgwDownload
        '
        Me.bgwDownload.WorkerSupportsCancellation = True
        '
        'bgwGetControllerInfo
        '
        Me.bgwGetControllerInfo.WorkerSupportsCancellation = True
        '
        'BgwGetDownloadActions
        '
        Me.BgwGetDownloadActions.WorkerSupportsCancellation = True
        '
        'bgwGetControllerPackage
        '
        Me.bgwGetControllerPackage.WorkerSupportsCancellation = True
        '
        'tmrShowReleaseHistory
        '
        Me.tmrShowReleaseHistory.Interval = 3000
        '
        'bgwSetInstanceNumber
        '
        Me.bgwSetInstanceNumber.WorkerSupportsCancellation = True
        '
        'tmrRefreshDownloadStatus
        '
        Me.tmrRefreshDownloadStatus.Interval = 3000
        '
        'bgwGetSupervisoryList
        '
        Me.bgwGetSupervisoryList.WorkerSupportsCancellation = True
        '
        'ErrorProvider
        '
        Me.ErrorProvider.ContainerControl = Me
        '
        'bgwReadAttribute
        '
        Me.bgwReadAttribute.WorkerSupportsCancellation = True
        '
        'bgwWriteAttribute
        '
        Me.bgwWriteAttribute.WorkerSupportsCancellation = True
        '
        'BgwCancelDownload
        '
        Me.BgwCancelDownload.WorkerSupportsCancellation = True
        '
        'TmrCancelGetDowloadingActions
        '
        Me.TmrCancelGetDowloadingActions.Interval = 1000
        '
        'BgwMulticastDownload
        '
        Me.BgwMulticastDownload.WorkerSupportsCancellation = True
        '
        'BgwLoadPackages
        '
        Me.BgwLoadPackages.WorkerSupportsCancellation = True
        '
        'BgwCalculatePlan
        '
        Me.BgwCalculatePlan.WorkerSupportsCancellation = True
        '
        'BgwBuildControllerList
        '
        Me.BgwBuildControllerList.WorkerSupportsCancellation = True
        '
        'BgwSetDHCPEnabled
        '
        Me.BgwSetDHCPEnabled.WorkerSupportsCancellation = True
        '
        'BgwGetDiscoveredDeviceInfo
        '
        Me.BgwGetDiscoveredDeviceInfo.WorkerSupportsCancellation = True
        '
        'BgwUpdateInstanceNumber
        '
        Me.BgwUpdateInstanceNumber.WorkerSupportsCancellation = True
        '
        'BgwRefreshGridAfterUpdate
        '
        Me.BgwRefreshGridAfterUpdate.WorkerSupportsCancellation = True
        '
        'bgwApplyCommand
        '
        Me.bgwApplyCommand.WorkerSupportsCancellation = True
        '
        'TmrCheckResult
        '
        Me.TmrCheckResult.Interval = 500
        '
        'TmrKeepAwake
        '
        Me.TmrKeepAwake.Enabled = True
        Me.TmrKeepAwake.Interval = 5000
        '
        'TmrRecoverProcess
        '
        Me.TmrRecoverProcess.Interval = 5000
        '
        'TmrRecoverProcess2
        '
        Me.TmrRecoverProcess2.Interval = 5000
        '
        'ntabMain
        '
        Me.ntabMain.Controls.Add(Me.tpgStep0)
        Me.ntabMain.Controls.Add(Me.tpgStep1)
        Me.ntabMain.Controls.Add(Me.tpgStep2)
        Me.ntabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ntabMain.HideTabButton = False
        Me.ntabMain.ItemSize = New System.Drawing.Size(62, 18)
        Me.ntabMain.Location = New System.Drawing.Point(0, 59)
        Me.ntabMain.Margin = New System.Windows.Forms.Padding(0)
        Me.ntabMain.Name = "ntabMain"
        Me.ntabMain.SelectedIndex = 0
        Me.ntabMain.Size = New System.Drawing.Size(1187, 498)
        Me.ntabMain.TabIndex = 3
        '
        'tpgStep0
        '
        Me.tpgStep0.BackColor = System.Drawing.SystemColors.Control
        Me.tpgStep0.Controls.Add(Me.tlpStep0)
        Me.tpgStep0.Location = New System.Drawing.Point(4, 22)
        Me.tpgStep0.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tpgStep0.Name = "tpgStep0"
        Me.tpgStep0.Padding = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tpgStep0.Size = New System.Drawing.Size(1179, 472)
        Me.tpgStep0.TabIndex = 0
        Me.tpgStep0.Text = "Step 0"
        '
        'tlpStep0
        '
        Me.tlpStep0.ColumnCount = 1
        Me.tlpStep0.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpStep0.Controls.Add(Me.grbToolMode, 0, 0)
        Me.tlpStep0.Controls.Add(Me.slpMain, 0, 2)
        Me.tlpStep0.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpStep0.Location = New System.Drawing.Point(2, 3)
        Me.tlpStep0.Name = "tlpStep0"
        Me.tlpStep0.RowCount = 3
        Me.tlpStep0.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpStep0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.tlpStep0.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpStep0.Size = New System.Drawing.Size(1175, 466)
        Me.tlpStep0.TabIndex = 1
        '
        'grbToolMode
        '
        Me.grbToolMode.AutoSize = True
        Me.grbToolMode.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.grbToolMode.Controls.Add(Me.tlpToolMode)
        Me.grbToolMode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grbToolMode.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grbToolMode.ForeColor = System.Drawing.Color.Navy
        Me.grbToolMode.Location = New System.Drawing.Point(3, 3)
        Me.grbToolMode.Name = "grbToolMode"
        Me.grbToolMode.Padding = New System.Windows.Forms.Padding(3, 3, 3, 6)
        Me.grbToolMode.Size = New System.Drawing.Size(1169, 54)
        Me.grbToolMode.TabIndex = 0
        Me.grbToolMode.TabStop = False
        Me.grbToolMode.Text = "Tool Mode"
        '
        'tlpToolMode
        '
        Me.tlpToolMode.AutoSize = True
        Me.tlpToolMode.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpToolMode.ColumnCount = 8
        Me.tlpToolMode.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpToolMode.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.tlpToolMode.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpToolMode.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.tlpToolMode.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpToolMode.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.tlpToolMode.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpToolMode.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpToolMode.Controls.Add(Me.RabMode_TransferToDevice, 0, 0)
        Me.tlpToolMode.Controls.Add(Me.RabMode_ReadWriteAttr, 4, 0)
        Me.tlpToolMode.Controls.Add(Me.RabMode_TransferToComputer, 2, 0)
        Me.tlpToolMode.Controls.Add(Me.RabMode_OnlineCommand, 6, 0)
        Me.tlpToolMode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpToolMode.Location = New System.Drawing.Point(3, 21)
        Me.tlpToolMode.Name = "tlpToolMode"
        Me.tlpToolMode.RowCount = 1
        Me.tlpToolMode.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpToolMode.Size = New System.Drawing.Size(1163, 27)
        Me.tlpToolMode.TabIndex = 0
        '
        'RabMode_TransferToDevice
        '
        Me.RabMode_TransferToDevice.AutoSize = True
        Me.RabMode_TransferToDevice.Checked = True
        Me.RabMode_TransferToDevice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RabMode_TransferToDevice.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RabMode_TransferToDevice.ForeColor = System.Drawing.Color.Navy
        Me.RabMode_TransferToDevice.Location = New System.Drawing.Point(3, 3)
        Me.RabMode_TransferToDevice.Name = "RabMode_TransferToDevice"
        Me.RabMode_TransferToDevice.Size = New System.Drawing.Size(264, 21)
        Me.RabMode_TransferToDevice.TabIndex = 0
        Me.RabMode_TransferToDevice.TabStop = True
        Me.RabMode_TransferToDevice.Text = "Transfer CAFs to Multiple Controllers"
        Me.RabMode_TransferToDevice.UseVisualStyleBackColor = True
        '
        'RabMode_ReadWriteAttr
        '
        Me.RabMode_ReadWriteAttr.AutoSize = True
        Me.RabMode_ReadWriteAttr.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RabMode_ReadWriteAttr.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RabMode_ReadWriteAttr.ForeColor = System.Drawing.Color.Navy
        Me.RabMode_ReadWriteAttr.Location = New System.Drawing.Point(632, 3)
        Me.RabMode_ReadWriteAttr.Name = "RabMode_ReadWriteAttr"
        Me.RabMode_ReadWriteAttr.Size = New System.Drawing.Size(218, 21)
        Me.RabMode_ReadWriteAttr.TabIndex = 1
        Me.RabMode_ReadWriteAttr.TabStop = True
        Me.RabMode_ReadWriteAttr.Text = "Read / Write Attributes Online"
        Me.RabMode_ReadWriteAttr.UseVisualStyleBackColor = True
        '
        'RabMode_TransferToComputer
        '
        Me.RabMode_TransferToComputer.AutoSize = True
        Me.RabMode_TransferToComputer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RabMode_TransferToComputer.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RabMode_TransferToComputer.ForeColor = System.Drawing.Color.Navy
        Me.RabMode_TransferToComputer.Location = New System.Drawing.Point(283, 3)
        Me.RabMode_TransferToComputer.Name = "RabMode_TransferToComputer"
        Me.RabMode_TransferToComputer.Size = New System.Drawing.Size(333, 21)
        Me.RabMode_TransferToComputer.TabIndex = 2
        Me.RabMode_TransferToComputer.TabStop = True
        Me.RabMode_TransferToComputer.Text = "Transfer Multiple Controllers CAFs to Computer"
        Me.RabMode_TransferToComputer.UseVisualStyleBackColor = True
        '
        'RabMode_OnlineCommand
        '
        Me.RabMode_OnlineCommand.AutoSize = True
        Me.RabMode_OnlineCommand.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RabMode_OnlineCommand.Location = New System.Drawing.Point(866, 3)
        Me.RabMode_OnlineCommand.Name = "RabMode_OnlineCommand"
        Me.RabMode_OnlineCommand.Size = New System.Drawing.Size(149, 21)
        Me.RabMode_OnlineCommand.TabIndex = 3
        Me.RabMode_OnlineCommand.TabStop = True
        Me.RabMode_OnlineCommand.Text = "Online Commands"
        Me.RabMode_OnlineCommand.UseVisualStyleBackColor = True
        '
        'slpMain
        '
        Me.slpMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.slpMain.Location = New System.Drawing.Point(2, 73)
        Me.slpMain.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.slpMain.Name = "slpMain"
        '
        'slpMain.Panel1
        '
        Me.slpMain.Panel1.Controls.Add(Me.grbLeftPanel)
        '
        'slpMain.Panel2
        '
        Me.slpMain.Panel2.Controls.Add(Me.grbRightPanel)
        Me.slpMain.Size = New System.Drawing.Size(1171, 390)
        Me.slpMain.SplitterDistance = 387
        Me.slpMain.SplitterWidth = 3
        Me.slpMain.TabIndex = 0
        '
        'grbLeftPanel
        '
        Me.grbLeftPanel.Controls.Add(Me.panLeftPanel)
        Me.grbLeftPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grbLeftPanel.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grbLeftPanel.ForeColor = System.Drawing.Color.Navy
        Me.grbLeftPanel.Location = New System.Drawing.Point(0, 0)
        Me.grbLeftPanel.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.grbLeftPanel.Name = "grbLeftPanel"
        Me.grbLeftPanel.Padding = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.grbLeftPanel.Size = New System.Drawing.Size(387, 390)
        Me.grbLeftPanel.TabIndex = 0
        Me.grbLeftPanel.TabStop = False
        Me.grbLeftPanel.Text = "Connection Type"
        '
        'panLeftPanel
        '
        Me.panLeftPanel.AutoScroll = True
        Me.panLeftPanel.AutoSize = True
        Me.panLeftPanel.Controls.Add(Me.tlpLeftPanel)
        Me.panLeftPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panLeftPanel.Location = New System.Drawing.Point(2, 21)
        Me.panLeftPanel.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.panLeftPanel.Name = "panLeftPanel"
        Me.panLeftPanel.Size = New System.Drawing.Size(383, 366)
        Me.panLeftPanel.TabIndex = 9
        '
        'tlpLeftPanel
        '
        Me.tlpLeftPanel.AutoScroll = True
        Me.tlpLeftPanel.AutoSize = True
        Me.tlpLeftPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpLeftPanel.ColumnCount = 2
        Me.tlpLeftPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 4.0!))
        Me.tlpLeftPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpLeftPanel.Controls.Add(Me.rabDirectEthernet, 1, 2)
        Me.tlpLeftPanel.Controls.Add(Me.rabBluetooth, 1, 3)
        Me.tlpLeftPanel.Controls.Add(Me.rabZigBee, 1, 4)
        Me.tlpLeftPanel.Controls.Add(Me.rabNxEPassthru, 1, 0)
        Me.tlpLeftPanel.Controls.Add(Me.rabBACnetRouter, 1, 1)
        Me.tlpLeftPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.tlpLeftPanel.Location = New System.Drawing.Point(0, 0)
        Me.tlpLeftPanel.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tlpLeftPanel.Name = "tlpLeftPanel"
        Me.tlpLeftPanel.RowCount = 5
        Me.tlpLeftPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpLeftPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpLeftPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpLeftPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpLeftPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpLeftPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpLeftPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpLeftPanel.Size = New System.Drawing.Size(383, 205)
        Me.tlpLeftPanel.TabIndex = 0
        '
        'rabDirectEthernet
        '
        Me.rabDirectEthernet.AutoSize = True
        Me.rabDirectEthernet.Checked = True
        Me.rabDirectEthernet.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rabDirectEthernet.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rabDirectEthernet.ForeColor = System.Drawing.Color.Black
        Me.rabDirectEthernet.Location = New System.Drawing.Point(6, 85)
        Me.rabDirectEthernet.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.rabDirectEthernet.MinimumSize = New System.Drawing.Size(0, 35)
        Me.rabDirectEthernet.Name = "rabDirectEthernet"
        Me.rabDirectEthernet.Size = New System.Drawing.Size(375, 35)
        Me.rabDirectEthernet.TabIndex = 0
        Me.rabDirectEthernet.TabStop = True
        Me.rabDirectEthernet.Text = "Direct Ethernet"
        Me.rabDirectEthernet.UseVisualStyleBackColor = True
        '
        'rabBluetooth
        '
        Me.rabBluetooth.AutoSize = True
        Me.rabBluetooth.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rabBluetooth.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rabBluetooth.ForeColor = System.Drawing.Color.Black
        Me.rabBluetooth.Location = New System.Drawing.Point(6, 126)
        Me.rabBluetooth.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.rabBluetooth.MinimumSize = New System.Drawing.Size(0, 35)
        Me.rabBluetooth.Name = "rabBluetooth"
        Me.rabBluetooth.Size = New System.Drawing.Size(375, 35)
        Me.rabBluetooth.TabIndex = 2
        Me.rabBluetooth.Text = "Bluetooth"
        Me.rabBluetooth.UseVisualStyleBackColor = True
        '
        'rabZigBee
        '
        Me.rabZigBee.AutoSize = True
        Me.rabZigBee.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rabZigBee.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rabZigBee.ForeColor = System.Drawing.Color.Black
        Me.rabZigBee.Location = New System.Drawing.Point(6, 167)
        Me.rabZigBee.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.rabZigBee.MinimumSize = New System.Drawing.Size(0, 35)
        Me.rabZigBee.Name = "rabZigBee"
        Me.rabZigBee.Size = New System.Drawing.Size(375, 35)
        Me.rabZigBee.TabIndex = 4
        Me.rabZigBee.Text = "ZigBee"
        Me.rabZigBee.UseVisualStyleBackColor = True
        '
        'rabNxEPassthru
        '
        Me.rabNxEPassthru.AutoSize = True
        Me.rabNxEPassthru.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rabNxEPassthru.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rabNxEPassthru.ForeColor = System.Drawing.Color.Black
        Me.rabNxEPassthru.Location = New System.Drawing.Point(6, 3)
        Me.rabNxEPassthru.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.rabNxEPassthru.MinimumSize = New System.Drawing.Size(0, 35)
        Me.rabNxEPassthru.Name = "rabNxEPassthru"
        Me.rabNxEPassthru.Size = New System.Drawing.Size(375, 35)
        Me.rabNxEPassthru.TabIndex = 1
        Me.rabNxEPassthru.Text = "NxE Passthru"
        Me.rabNxEPassthru.UseVisualStyleBackColor = True
        '
        'rabBACnetRouter
        '
        Me.rabBACnetRouter.AutoSize = True
        Me.rabBACnetRouter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rabBACnetRouter.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rabBACnetRouter.ForeColor = System.Drawing.Color.Black
        Me.rabBACnetRouter.Location = New System.Drawing.Point(6, 44)
        Me.rabBACnetRouter.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.rabBACnetRouter.MinimumSize = New System.Drawing.Size(0, 35)
        Me.rabBACnetRouter.Name = "rabBACnetRouter"
        Me.rabBACnetRouter.Size = New System.Drawing.Size(375, 35)
        Me.rabBACnetRouter.TabIndex = 3
        Me.rabBACnetRouter.Text = "MAP 4.2+ / BACnet Router"
        Me.rabBACnetRouter.UseVisualStyleBackColor = True
        '
        'grbRightPanel
        '
        Me.grbRightPanel.Controls.Add(Me.ntabConnectionParams)
        Me.grbRightPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grbRightPanel.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grbRightPanel.ForeColor = System.Drawing.Color.Navy
        Me.grbRightPanel.Location = New System.Drawing.Point(0, 0)
        Me.grbRightPanel.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.grbRightPanel.Name = "grbRightPanel"
        Me.grbRightPanel.Padding = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.grbRightPanel.Size = New System.Drawing.Size(781, 390)
        Me.grbRightPanel.TabIndex = 0
        Me.grbRightPanel.TabStop = False
        Me.grbRightPanel.Text = "Connection Parameters"
        '
        'ntabConnectionParams
        '
        Me.ntabConnectionParams.Controls.Add(Me.tpgDirectEthernet)
        Me.ntabConnectionParams.Controls.Add(Me.tpgNxEPassthru)
        Me.ntabConnectionParams.Controls.Add(Me.tpgBluetooth)
        Me.ntabConnectionParams.Controls.Add(Me.tpgBACnetRouter)
        Me.ntabConnectionParams.Controls.Add(Me.tpgZigBee)
        Me.ntabConnectionParams.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ntabConnectionParams.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ntabConnectionParams.HideTabButton = False
        Me.ntabConnectionParams.ItemSize = New System.Drawing.Size(62, 18)
        Me.ntabConnectionParams.Location = New System.Drawing.Point(2, 21)
        Me.ntabConnectionParams.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.ntabConnectionParams.Name = "ntabConnectionParams"
        Me.ntabConnectionParams.SelectedIndex = 0
        Me.ntabConnectionParams.Size = New System.Drawing.Size(777, 366)
        Me.ntabConnectionParams.TabIndex = 0
        '
        'tpgDirectEthernet
        '
        Me.tpgDirectEthernet.AutoScroll = True
        Me.tpgDirectEthernet.BackColor = System.Drawing.SystemColors.Control
        Me.tpgDirectEthernet.Controls.Add(Me.tlpDirectEthernet)
        Me.tpgDirectEthernet.ForeColor = System.Drawing.Color.Gray
        Me.tpgDirectEthernet.Location = New System.Drawing.Point(4, 22)
        Me.tpgDirectEthernet.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tpgDirectEthernet.Name = "tpgDirectEthernet"
        Me.tpgDirectEthernet.Padding = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tpgDirectEthernet.Size = New System.Drawing.Size(769, 340)
        Me.tpgDirectEthernet.TabIndex = 0
        Me.tpgDirectEthernet.Text = "Direct Ethernet"
        '
        'tlpDirectEthernet
        '
        Me.tlpDirectEthernet.AutoSize = True
        Me.tlpDirectEthernet.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpDirectEthernet.ColumnCount = 4
        Me.tlpDirectEthernet.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpDirectEthernet.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpDirectEthernet.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.tlpDirectEthernet.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.tlpDirectEthernet.Controls.Add(Me.lblDirectEthernet_UDPPort, 0, 0)
        Me.tlpDirectEthernet.Controls.Add(Me.txtDirectEthernet_UDPPort, 1, 0)
        Me.tlpDirectEthernet.Controls.Add(Me.lblDirectEthernet_NetworkInterface, 0, 1)
        Me.tlpDirectEthernet.Controls.Add(Me.cmbDirectEthernet_NetworkInterface, 1, 1)
        Me.tlpDirectEthernet.Dock = System.Windows.Forms.DockStyle.Top
        Me.tlpDirectEthernet.Location = New System.Drawing.Point(2, 3)
        Me.tlpDirectEthernet.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tlpDirectEthernet.Name = "tlpDirectEthernet"
        Me.tlpDirectEthernet.RowCount = 2
        Me.tlpDirectEthernet.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpDirectEthernet.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpDirectEthernet.Size = New System.Drawing.Size(765, 58)
        Me.tlpDirectEthernet.TabIndex = 0
        '
        'lblDirectEthernet_UDPPort
        '
        Me.lblDirectEthernet_UDPPort.AutoSize = True
        Me.lblDirectEthernet_UDPPort.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDirectEthernet_UDPPort.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDirectEthernet_UDPPort.ForeColor = System.Drawing.Color.Black
        Me.lblDirectEthernet_UDPPort.Location = New System.Drawing.Point(2, 3)
        Me.lblDirectEthernet_UDPPort.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.lblDirectEthernet_UDPPort.Name = "lblDirectEthernet_UDPPort"
        Me.lblDirectEthernet_UDPPort.Size = New System.Drawing.Size(107, 22)
        Me.lblDirectEthernet_UDPPort.TabIndex = 0
        Me.lblDirectEthernet_UDPPort.Text = "UDP Port"
        Me.lblDirectEthernet_UDPPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDirectEthernet_UDPPort
        '
        Me.txtDirectEthernet_UDPPort.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDirectEthernet_UDPPort.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtDirectEthernet_UDPPort.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDirectEthernet_UDPPort.Location = New System.Drawing.Point(113, 3)
        Me.txtDirectEthernet_UDPPort.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.txtDirectEthernet_UDPPort.Name = "txtDirectEthernet_UDPPort"
        Me.txtDirectEthernet_UDPPort.Size = New System.Drawing.Size(580, 22)
        Me.txtDirectEthernet_UDPPort.TabIndex = 1
        Me.txtDirectEthernet_UDPPort.Text = "47808"
        '
        'lblDirectEthernet_NetworkInterface
        '
        Me.lblDirectEthernet_NetworkInterface.AutoSize = True
        Me.lblDirectEthernet_NetworkInterface.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDirectEthernet_NetworkInterface.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDirectEthernet_NetworkInterface.ForeColor = System.Drawing.Color.Black
        Me.lblDirectEthernet_NetworkInterface.Location = New System.Drawing.Point(2, 31)
        Me.lblDirectEthernet_NetworkInterface.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.lblDirectEthernet_NetworkInterface.Name = "lblDirectEthernet_NetworkInterface"
        Me.lblDirectEthernet_NetworkInterface.Size = New System.Drawing.Size(107, 24)
        Me.lblDirectEthernet_NetworkInterface.TabIndex = 2
        Me.lblDirectEthernet_NetworkInterface.Text = "Network Interface"
        Me.lblDirectEthernet_NetworkInterface.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbDirectEthernet_NetworkInterface
        '
        Me.cmbDirectEthernet_NetworkInterface.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbDirectEthernet_NetworkInterface.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDirectEthernet_NetworkInterface.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmbDirectEthernet_NetworkInterface.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbDirectEthernet_NetworkInterface.FormattingEnabled = True
        Me.cmbDirectEthernet_NetworkInterface.Location = New System.Drawing.Point(113, 31)
        Me.cmbDirectEthernet_NetworkInterface.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.cmbDirectEthernet_NetworkInterface.Name = "cmbDirectEthernet_NetworkInterface"
        Me.cmbDirectEthernet_NetworkInterface.Size = New System.Drawing.Size(580, 24)
        Me.cmbDirectEthernet_NetworkInterface.Sorted = True
        Me.cmbDirectEthernet_NetworkInterface.TabIndex = 3
        '
        'tpgNxEPassthru
        '
        Me.tpgNxEPassthru.AutoScroll = True
        Me.tpgNxEPassthru.BackColor = System.Drawing.SystemColors.Control
        Me.tpgNxEPassthru.Controls.Add(Me.tlpNxEPassthru)
        Me.tpgNxEPassthru.ForeColor = System.Drawing.Color.Gray
        Me.tpgNxEPassthru.Location = New System.Drawing.Point(4, 22)
        Me.tpgNxEPassthru.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tpgNxEPassthru.Name = "tpgNxEPassthru"
        Me.tpgNxEPassthru.Padding = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tpgNxEPassthru.Size = New System.Drawing.Size(769, 340)
        Me.tpgNxEPassthru.TabIndex = 1
        Me.tpgNxEPassthru.Text = "NxE Passthru"
        '
        'tlpNxEPassthru
        '
        Me.tlpNxEPassthru.AutoSize = True
        Me.tlpNxEPassthru.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpNxEPassthru.ColumnCount = 4
        Me.tlpNxEPassthru.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpNxEPassthru.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpNxEPassthru.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpNxEPassthru.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.tlpNxEPassthru.Controls.Add(Me.lblNxEPassthru_HostName, 0, 0)
        Me.tlpNxEPassthru.Controls.Add(Me.lblNxEPassthru_UserName, 0, 1)
        Me.tlpNxEPassthru.Controls.Add(Me.txtNxEPassthru_UserName, 1, 1)
        Me.tlpNxEPassthru.Controls.Add(Me.lblNxEPassthru_Password, 0, 2)
        Me.tlpNxEPassthru.Controls.Add(Me.txtNxEPassthru_Password, 1, 2)
        Me.tlpNxEPassthru.Controls.Add(Me.btnNxEPassthru_Login, 1, 3)
        Me.tlpNxEPassthru.Controls.Add(Me.lblNxEPassthru_SupervDevice, 0, 4)
        Me.tlpNxEPassthru.Controls.Add(Me.cmbNxEPassthru_SupervDevice, 1, 4)
        Me.tlpNxEPassthru.Controls.Add(Me.lblNxEPassthru_Trunk, 0, 5)
        Me.tlpNxEPassthru.Controls.Add(Me.cmbNxEPassthru_Trunk, 1, 5)
        Me.tlpNxEPassthru.Controls.Add(Me.btnNxEPassthru_HostName_Lookup, 2, 0)
        Me.tlpNxEPassthru.Controls.Add(Me.cmbNxEPassthru_HostName, 1, 0)
        Me.tlpNxEPassthru.Controls.Add(Me.prbNxEPassthru_LoginProgress, 1, 6)
        Me.tlpNxEPassthru.Dock = System.Windows.Forms.DockStyle.Top
        Me.tlpNxEPassthru.Location = New System.Drawing.Point(2, 3)
        Me.tlpNxEPassthru.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tlpNxEPassthru.Name = "tlpNxEPassthru"
        Me.tlpNxEPassthru.RowCount = 7
        Me.tlpNxEPassthru.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpNxEPassthru.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpNxEPassthru.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpNxEPassthru.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpNxEPassthru.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpNxEPassthru.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpNxEPassthru.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpNxEPassthru.Size = New System.Drawing.Size(765, 198)
        Me.tlpNxEPassthru.TabIndex = 0
        '
        'lblNxEPassthru_HostName
        '
        Me.lblNxEPassthru_HostName.AutoSize = True
        Me.lblNxEPassthru_HostName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblNxEPassthru_HostName.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNxEPassthru_HostName.ForeColor = System.Drawing.Color.Black
        Me.lblNxEPassthru_HostName.Location = New System.Drawing.Point(2, 3)
        Me.lblNxEPassthru_HostName.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.lblNxEPassthru_HostName.Name = "lblNxEPassthru_HostName"
        Me.lblNxEPassthru_HostName.Size = New System.Drawing.Size(147, 23)
        Me.lblNxEPassthru_HostName.TabIndex = 0
        Me.lblNxEPassthru_HostName.Text = "Host Name / IP Address"
        Me.lblNxEPassthru_HostName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblNxEPassthru_UserName
        '
        Me.lblNxEPassthru_UserName.AutoSize = True
        Me.lblNxEPassthru_UserName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblNxEPassthru_UserName.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNxEPassthru_UserName.ForeColor = System.Drawing.Color.Black
        Me.lblNxEPassthru_UserName.Location = New System.Drawing.Point(2, 32)
        Me.lblNxEPassthru_UserName.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.lblNxEPassthru_UserName.Name = "lblNxEPassthru_UserName"
        Me.lblNxEPassthru_UserName.Size = New System.Drawing.Size(147, 22)
        Me.lblNxEPassthru_UserName.TabIndex = 2
        Me.lblNxEPassthru_UserName.Text = "User Name"
        Me.lblNxEPassthru_UserName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtNxEPassthru_UserName
        '
        Me.txtNxEPassthru_UserName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtNxEPassthru_UserName.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNxEPassthru_UserName.Location = New System.Drawing.Point(153, 32)
        Me.txtNxEPassthru_UserName.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.txtNxEPassthru_UserName.Name = "txtNxEPassthru_UserName"
        Me.txtNxEPassthru_UserName.Size = New System.Drawing.Size(542, 22)
        Me.txtNxEPassthru_UserName.TabIndex = 3
        '
        'lblNxEPassthru_Password
        '
        Me.lblNxEPassthru_Password.AutoSize = True
        Me.lblNxEPassthru_Password.BackColor = System.Drawing.SystemColors.Control
        Me.lblNxEPassthru_Password.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblNxEPassthru_Password.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNxEPassthru_Password.ForeColor = System.Drawing.Color.Black
        Me.lblNxEPassthru_Password.Location = New System.Drawing.Point(2, 60)
        Me.lblNxEPassthru_Password.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.lblNxEPassthru_Password.Name = "lblNxEPassthru_Password"
        Me.lblNxEPassthru_Password.Size = New System.Drawing.Size(147, 22)
        Me.lblNxEPassthru_Password.TabIndex = 4
        Me.lblNxEPassthru_Password.Text = "Password"
        Me.lblNxEPassthru_Password.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtNxEPassthru_Password
        '
        Me.txtNxEPassthru_Password.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtNxEPassthru_Password.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNxEPassthru_Password.Location = New System.Drawing.Point(153, 60)
        Me.txtNxEPassthru_Password.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.txtNxEPassthru_Password.Name = "txtNxEPassthru_Password"
        Me.txtNxEPassthru_Password.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtNxEPassthru_Password.Size = New System.Drawing.Size(542, 22)
        Me.txtNxEPassthru_Password.TabIndex = 5
        '
        'btnNxEPassthru_Login
        '
        Me.btnNxEPassthru_Login.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnNxEPassthru_Login.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnNxEPassthru_Login.ForeColor = System.Drawing.Color.Black
        Me.btnNxEPassthru_Login.Location = New System.Drawing.Point(153, 88)
        Me.btnNxEPassthru_Login.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnNxEPassthru_Login.Name = "btnNxEPassthru_Login"
        Me.btnNxEPassthru_Login.Size = New System.Drawing.Size(542, 27)
        Me.btnNxEPassthru_Login.TabIndex = 6
        Me.btnNxEPassthru_Login.Text = "Login"
        Me.btnNxEPassthru_Login.UseVisualStyleBackColor = True
        '
        'lblNxEPassthru_SupervDevice
        '
        Me.lblNxEPassthru_SupervDevice.AutoSize = True
        Me.lblNxEPassthru_SupervDevice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblNxEPassthru_SupervDevice.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNxEPassthru_SupervDevice.ForeColor = System.Drawing.Color.Black
        Me.lblNxEPassthru_SupervDevice.Location = New System.Drawing.Point(2, 121)
        Me.lblNxEPassthru_SupervDevice.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.lblNxEPassthru_SupervDevice.Name = "lblNxEPassthru_SupervDevice"
        Me.lblNxEPassthru_SupervDevice.Size = New System.Drawing.Size(147, 24)
        Me.lblNxEPassthru_SupervDevice.TabIndex = 7
        Me.lblNxEPassthru_SupervDevice.Text = "Supervisory Device"
        Me.lblNxEPassthru_SupervDevice.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbNxEPassthru_SupervDevice
        '
        Me.cmbNxEPassthru_SupervDevice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbNxEPassthru_SupervDevice.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbNxEPassthru_SupervDevice.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmbNxEPassthru_SupervDevice.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbNxEPassthru_SupervDevice.FormattingEnabled = True
        Me.cmbNxEPassthru_SupervDevice.Location = New System.Drawing.Point(154, 121)
        Me.cmbNxEPassthru_SupervDevice.Name = "cmbNxEPassthru_SupervDevice"
        Me.cmbNxEPassthru_SupervDevice.Size = New System.Drawing.Size(540, 24)
        Me.cmbNxEPassthru_SupervDevice.Sorted = True
        Me.cmbNxEPassthru_SupervDevice.TabIndex = 8
        '
        'lblNxEPassthru_Trunk
        '
        Me.lblNxEPassthru_Trunk.AutoSize = True
        Me.lblNxEPassthru_Trunk.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblNxEPassthru_Trunk.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNxEPassthru_Trunk.ForeColor = System.Drawing.Color.Black
        Me.lblNxEPassthru_Trunk.Location = New System.Drawing.Point(2, 151)
        Me.lblNxEPassthru_Trunk.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.lblNxEPassthru_Trunk.Name = "lblNxEPassthru_Trunk"
        Me.lblNxEPassthru_Trunk.Size = New System.Drawing.Size(147, 24)
        Me.lblNxEPassthru_Trunk.TabIndex = 9
        Me.lblNxEPassthru_Trunk.Text = "Trunk"
        Me.lblNxEPassthru_Trunk.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbNxEPassthru_Trunk
        '
        Me.cmbNxEPassthru_Trunk.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbNxEPassthru_Trunk.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbNxEPassthru_Trunk.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmbNxEPassthru_Trunk.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbNxEPassthru_Trunk.FormattingEnabled = True
        Me.cmbNxEPassthru_Trunk.Location = New System.Drawing.Point(154, 151)
        Me.cmbNxEPassthru_Trunk.Name = "cmbNxEPassthru_Trunk"
        Me.cmbNxEPassthru_Trunk.Size = New System.Drawing.Size(540, 24)
        Me.cmbNxEPassthru_Trunk.Sorted = True
        Me.cmbNxEPassthru_Trunk.TabIndex = 10
        '
        'btnNxEPassthru_HostName_Lookup
        '
        Me.btnNxEPassthru_HostName_Lookup.AutoEllipsis = True
        Me.btnNxEPassthru_HostName_Lookup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnNxEPassthru_HostName_Lookup.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnNxEPassthru_HostName_Lookup.Location = New System.Drawing.Point(700, 3)
        Me.btnNxEPassthru_HostName_Lookup.Name = "btnNxEPassthru_HostName_Lookup"
        Me.btnNxEPassthru_HostName_Lookup.Size = New System.Drawing.Size(32, 23)
        Me.btnNxEPassthru_HostName_Lookup.TabIndex = 11
        Me.btnNxEPassthru_HostName_Lookup.Text = " Select Host Name / IP Address"
        Me.btnNxEPassthru_HostName_Lookup.UseVisualStyleBackColor = True
        '
        'cmbNxEPassthru_HostName
        '
        Me.cmbNxEPassthru_HostName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbNxEPassthru_HostName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbNxEPassthru_HostName.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmbNxEPassthru_HostName.FormattingEnabled = True
        Me.cmbNxEPassthru_HostName.Location = New System.Drawing.Point(153, 3)
        Me.cmbNxEPassthru_HostName.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.cmbNxEPassthru_HostName.Name = "cmbNxEPassthru_HostName"
        Me.cmbNxEPassthru_HostName.Size = New System.Drawing.Size(542, 21)
        Me.cmbNxEPassthru_HostName.TabIndex = 12
        '
        'prbNxEPassthru_LoginProgress
        '
        Me.prbNxEPassthru_LoginProgress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.prbNxEPassthru_LoginProgress.Location = New System.Drawing.Point(154, 181)
        Me.prbNxEPassthru_LoginProgress.MarqueeAnimationSpeed = 200
        Me.prbNxEPassthru_LoginProgress.Name = "prbNxEPassthru_LoginProgress"
        Me.prbNxEPassthru_LoginProgress.Size = New System.Drawing.Size(540, 14)
        Me.prbNxEPassthru_LoginProgress.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        Me.prbNxEPassthru_LoginProgress.TabIndex = 13
        Me.prbNxEPassthru_LoginProgress.UseWaitCursor = True
        '
        'tpgBluetooth
        '
        Me.tpgBluetooth.AutoScroll = True
        Me.tpgBluetooth.BackColor = System.Drawing.SystemColors.Control
        Me.tpgBluetooth.Controls.Add(Me.tlpBluetooth)
        Me.tpgBluetooth.ForeColor = System.Drawing.Color.Gray
        Me.tpgBluetooth.Location = New System.Drawing.Point(4, 22)
        Me.tpgBluetooth.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tpgBluetooth.Name = "tpgBluetooth"
        Me.tpgBluetooth.Padding = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tpgBluetooth.Size = New System.Drawing.Size(769, 340)
        Me.tpgBluetooth.TabIndex = 2
        Me.tpgBluetooth.Text = "Bluetooth"
        '
        'tlpBluetooth
        '
        Me.tlpBluetooth.AutoSize = True
        Me.tlpBluetooth.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpBluetooth.ColumnCount = 3
        Me.tlpBluetooth.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpBluetooth.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpBluetooth.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.tlpBluetooth.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpBluetooth.Controls.Add(Me.lblBluetooth_BaudRate, 0, 0)
        Me.tlpBluetooth.Controls.Add(Me.cmbBluetooth_BaudRate, 1, 0)
        Me.tlpBluetooth.Controls.Add(Me.lblBluetooth_COMPort, 0, 1)
        Me.tlpBluetooth.Controls.Add(Me.cmbBluetooth_COMPort, 1, 1)
        Me.tlpBluetooth.Dock = System.Windows.Forms.DockStyle.Top
        Me.tlpBluetooth.Location = New System.Drawing.Point(2, 3)
        Me.tlpBluetooth.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tlpBluetooth.Name = "tlpBluetooth"
        Me.tlpBluetooth.RowCount = 2
        Me.tlpBluetooth.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpBluetooth.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpBluetooth.Size = New System.Drawing.Size(765, 58)
        Me.tlpBluetooth.TabIndex = 0
        '
        'lblBluetooth_BaudRate
        '
        Me.lblBluetooth_BaudRate.AutoSize = True
        Me.lblBluetooth_BaudRate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblBluetooth_BaudRate.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBluetooth_BaudRate.ForeColor = System.Drawing.Color.Black
        Me.lblBluetooth_BaudRate.Location = New System.Drawing.Point(2, 3)
        Me.lblBluetooth_BaudRate.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.lblBluetooth_BaudRate.Name = "lblBluetooth_BaudRate"
        Me.lblBluetooth_BaudRate.Size = New System.Drawing.Size(124, 24)
        Me.lblBluetooth_BaudRate.TabIndex = 0
        Me.lblBluetooth_BaudRate.Text = "Baud Rate"
        Me.lblBluetooth_BaudRate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbBluetooth_BaudRate
        '
        Me.cmbBluetooth_BaudRate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbBluetooth_BaudRate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBluetooth_BaudRate.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmbBluetooth_BaudRate.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbBluetooth_BaudRate.FormattingEnabled = True
        Me.cmbBluetooth_BaudRate.Location = New System.Drawing.Point(130, 3)
        Me.cmbBluetooth_BaudRate.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.cmbBluetooth_BaudRate.Name = "cmbBluetooth_BaudRate"
        Me.cmbBluetooth_BaudRate.Size = New System.Drawing.Size(603, 24)
        Me.cmbBluetooth_BaudRate.TabIndex = 1
        '
        'lblBluetooth_COMPort
        '
        Me.lblBluetooth_COMPort.AutoSize = True
        Me.lblBluetooth_COMPort.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblBluetooth_COMPort.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBluetooth_COMPort.ForeColor = System.Drawing.Color.Black
        Me.lblBluetooth_COMPort.Location = New System.Drawing.Point(2, 33)
        Me.lblBluetooth_COMPort.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.lblBluetooth_COMPort.Name = "lblBluetooth_COMPort"
        Me.lblBluetooth_COMPort.Size = New System.Drawing.Size(124, 22)
        Me.lblBluetooth_COMPort.TabIndex = 2
        Me.lblBluetooth_COMPort.Text = "Bluetooth COM Port"
        Me.lblBluetooth_COMPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbBluetooth_COMPort
        '
        Me.cmbBluetooth_COMPort.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbBluetooth_COMPort.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbBluetooth_COMPort.Location = New System.Drawing.Point(130, 33)
        Me.cmbBluetooth_COMPort.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.cmbBluetooth_COMPort.Name = "cmbBluetooth_COMPort"
        Me.cmbBluetooth_COMPort.Size = New System.Drawing.Size(603, 22)
        Me.cmbBluetooth_COMPort.TabIndex = 3
        '
        'tpgBACnetRouter
        '
        Me.tpgBACnetRouter.AutoScroll = True
        Me.tpgBACnetRouter.BackColor = System.Drawing.SystemColors.Control
        Me.tpgBACnetRouter.Controls.Add(Me.tlpBACnetRouter)
        Me.tpgBACnetRouter.ForeColor = System.Drawing.Color.Gray
        Me.tpgBACnetRouter.Location = New System.Drawing.Point(4, 22)
        Me.tpgBACnetRouter.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tpgBACnetRouter.Name = "tpgBACnetRouter"
        Me.tpgBACnetRouter.Padding = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tpgBACnetRouter.Size = New System.Drawing.Size(769, 340)
        Me.tpgBACnetRouter.TabIndex = 3
        Me.tpgBACnetRouter.Text = "BACnet Router"
        '
        'tlpBACnetRouter
        '
        Me.tlpBACnetRouter.AutoSize = True
        Me.tlpBACnetRouter.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpBACnetRouter.ColumnCount = 4
        Me.tlpBACnetRouter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpBACnetRouter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpBACnetRouter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.tlpBACnetRouter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.tlpBACnetRouter.Controls.Add(Me.lblBACnetRouter_Address, 0, 0)
        Me.tlpBACnetRouter.Controls.Add(Me.tlpBACnetRouter_Address, 1, 0)
        Me.tlpBACnetRouter.Controls.Add(Me.lblBACnetRouter_UDPPort, 0, 1)
        Me.tlpBACnetRouter.Controls.Add(Me.txtBACnetRouter_UDPPort, 1, 1)
        Me.tlpBACnetRouter.Controls.Add(Me.lblBACnetRouter_NetworkNumber, 0, 2)
        Me.tlpBACnetRouter.Controls.Add(Me.txtBACnetRouter_NetworkNumber, 1, 2)
        Me.tlpBACnetRouter.Controls.Add(Me.lblBACnetRouter_NetworkInterface, 0, 3)
        Me.tlpBACnetRouter.Controls.Add(Me.cmbBACnetRouter_NetworkInterface, 1, 3)
        Me.tlpBACnetRouter.Dock = System.Windows.Forms.DockStyle.Top
        Me.tlpBACnetRouter.Location = New System.Drawing.Point(2, 3)
        Me.tlpBACnetRouter.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tlpBACnetRouter.Name = "tlpBACnetRouter"
        Me.tlpBACnetRouter.RowCount = 4
        Me.tlpBACnetRouter.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpBACnetRouter.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpBACnetRouter.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpBACnetRouter.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpBACnetRouter.Size = New System.Drawing.Size(765, 114)
        Me.tlpBACnetRouter.TabIndex = 0
        '
        'lblBACnetRouter_Address
        '
        Me.lblBACnetRouter_Address.AutoSize = True
        Me.lblBACnetRouter_Address.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblBACnetRouter_Address.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBACnetRouter_Address.ForeColor = System.Drawing.Color.Black
        Me.lblBACnetRouter_Address.Location = New System.Drawing.Point(2, 3)
        Me.lblBACnetRouter_Address.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.lblBACnetRouter_Address.Name = "lblBACnetRouter_Address"
        Me.lblBACnetRouter_Address.Size = New System.Drawing.Size(107, 22)
        Me.lblBACnetRouter_Address.TabIndex = 0
        Me.lblBACnetRouter_Address.Text = "Address"
        Me.lblBACnetRouter_Address.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tlpBACnetRouter_Address
        '
        Me.tlpBACnetRouter_Address.AutoSize = True
        Me.tlpBACnetRouter_Address.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpBACnetRouter_Address.ColumnCount = 9
        Me.tlpBACnetRouter_Address.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpBACnetRouter_Address.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpBACnetRouter_Address.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpBACnetRouter_Address.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpBACnetRouter_Address.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpBACnetRouter_Address.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpBACnetRouter_Address.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpBACnetRouter_Address.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpBACnetRouter_Address.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpBACnetRouter_Address.Controls.Add(Me.txtBACnetRouter_AddressByte1, 0, 0)
        Me.tlpBACnetRouter_Address.Controls.Add(Me.txtBACnetRouter_AddressByte2, 2, 0)
        Me.tlpBACnetRouter_Address.Controls.Add(Me.txtBACnetRouter_AddressByte3, 4, 0)
        Me.tlpBACnetRouter_Address.Controls.Add(Me.lblBACnetRouter_AddressDot1, 1, 0)
        Me.tlpBACnetRouter_Address.Controls.Add(Me.lblBACnetRouter_AddressDot2, 3, 0)
        Me.tlpBACnetRouter_Address.Controls.Add(Me.lblBACnetRouter_AddressDot3, 5, 0)
        Me.tlpBACnetRouter_Address.Controls.Add(Me.txtBACnetRouter_AddressByte4, 6, 0)
        Me.tlpBACnetRouter_Address.Controls.Add(Me.btnSetMAPDefault, 8, 0)
        Me.tlpBACnetRouter_Address.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpBACnetRouter_Address.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tlpBACnetRouter_Address.Location = New System.Drawing.Point(111, 0)
        Me.tlpBACnetRouter_Address.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpBACnetRouter_Address.Name = "tlpBACnetRouter_Address"
        Me.tlpBACnetRouter_Address.RowCount = 1
        Me.tlpBACnetRouter_Address.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpBACnetRouter_Address.Size = New System.Drawing.Size(584, 28)
        Me.tlpBACnetRouter_Address.TabIndex = 1
        '
        'txtBACnetRouter_AddressByte1
        '
        Me.txtBACnetRouter_AddressByte1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtBACnetRouter_AddressByte1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBACnetRouter_AddressByte1.Location = New System.Drawing.Point(2, 3)
        Me.txtBACnetRouter_AddressByte1.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.txtBACnetRouter_AddressByte1.Name = "txtBACnetRouter_AddressByte1"
        Me.txtBACnetRouter_AddressByte1.Size = New System.Drawing.Size(42, 22)
        Me.txtBACnetRouter_AddressByte1.TabIndex = 0
        '
        'txtBACnetRouter_AddressByte2
        '
        Me.txtBACnetRouter_AddressByte2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtBACnetRouter_AddressByte2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBACnetRouter_AddressByte2.Location = New System.Drawing.Point(63, 3)
        Me.txtBACnetRouter_AddressByte2.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.txtBACnetRouter_AddressByte2.Name = "txtBACnetRouter_AddressByte2"
        Me.txtBACnetRouter_AddressByte2.Size = New System.Drawing.Size(42, 22)
        Me.txtBACnetRouter_AddressByte2.TabIndex = 1
        '
        'txtBACnetRouter_AddressByte3
        '
        Me.txtBACnetRouter_AddressByte3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBACnetRouter_AddressByte3.Location = New System.Drawing.Point(124, 3)
        Me.txtBACnetRouter_AddressByte3.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.txtBACnetRouter_AddressByte3.Name = "txtBACnetRouter_AddressByte3"
        Me.txtBACnetRouter_AddressByte3.Size = New System.Drawing.Size(42, 22)
        Me.txtBACnetRouter_AddressByte3.TabIndex = 2
        '
        'lblBACnetRouter_AddressDot1
        '
        Me.lblBACnetRouter_AddressDot1.AutoSize = True
        Me.lblBACnetRouter_AddressDot1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblBACnetRouter_AddressDot1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBACnetRouter_AddressDot1.ForeColor = System.Drawing.Color.Black
        Me.lblBACnetRouter_AddressDot1.Location = New System.Drawing.Point(48, 3)
        Me.lblBACnetRouter_AddressDot1.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.lblBACnetRouter_AddressDot1.Name = "lblBACnetRouter_AddressDot1"
        Me.lblBACnetRouter_AddressDot1.Size = New System.Drawing.Size(11, 22)
        Me.lblBACnetRouter_AddressDot1.TabIndex = 4
        Me.lblBACnetRouter_AddressDot1.Text = "."
        Me.lblBACnetRouter_AddressDot1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblBACnetRouter_AddressDot2
        '
        Me.lblBACnetRouter_AddressDot2.AutoSize = True
        Me.lblBACnetRouter_AddressDot2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblBACnetRouter_AddressDot2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBACnetRouter_AddressDot2.ForeColor = System.Drawing.Color.Black
        Me.lblBACnetRouter_AddressDot2.Location = New System.Drawing.Point(109, 3)
        Me.lblBACnetRouter_AddressDot2.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.lblBACnetRouter_AddressDot2.Name = "lblBACnetRouter_AddressDot2"
        Me.lblBACnetRouter_AddressDot2.Size = New System.Drawing.Size(11, 22)
        Me.lblBACnetRouter_AddressDot2.TabIndex = 4
        Me.lblBACnetRouter_AddressDot2.Text = "."
        Me.lblBACnetRouter_AddressDot2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblBACnetRouter_AddressDot3
        '
        Me.lblBACnetRouter_AddressDot3.AutoSize = True
        Me.lblBACnetRouter_AddressDot3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblBACnetRouter_AddressDot3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBACnetRouter_AddressDot3.ForeColor = System.Drawing.Color.Black
        Me.lblBACnetRouter_AddressDot3.Location = New System.Drawing.Point(170, 3)
        Me.lblBACnetRouter_AddressDot3.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.lblBACnetRouter_AddressDot3.Name = "lblBACnetRouter_AddressDot3"
        Me.lblBACnetRouter_AddressDot3.Size = New System.Drawing.Size(11, 22)
        Me.lblBACnetRouter_AddressDot3.TabIndex = 4
        Me.lblBACnetRouter_AddressDot3.Text = "."
        Me.lblBACnetRouter_AddressDot3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtBACnetRouter_AddressByte4
        '
        Me.txtBACnetRouter_AddressByte4.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBACnetRouter_AddressByte4.Location = New System.Drawing.Point(185, 3)
        Me.txtBACnetRouter_AddressByte4.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.txtBACnetRouter_AddressByte4.Name = "txtBACnetRouter_AddressByte4"
        Me.txtBACnetRouter_AddressByte4.Size = New System.Drawing.Size(42, 22)
        Me.txtBACnetRouter_AddressByte4.TabIndex = 3
        '
        'btnSetMAPDefault
        '
        Me.btnSetMAPDefault.AutoSize = True
        Me.btnSetMAPDefault.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnSetMAPDefault.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSetMAPDefault.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSetMAPDefault.ForeColor = System.Drawing.Color.Black
        Me.btnSetMAPDefault.Location = New System.Drawing.Point(476, 3)
        Me.btnSetMAPDefault.MaximumSize = New System.Drawing.Size(0, 22)
        Me.btnSetMAPDefault.Name = "btnSetMAPDefault"
        Me.btnSetMAPDefault.Size = New System.Drawing.Size(105, 22)
        Me.btnSetMAPDefault.TabIndex = 5
        Me.btnSetMAPDefault.Text = "MAP 4.2 Default"
        Me.btnSetMAPDefault.UseVisualStyleBackColor = True
        '
        'lblBACnetRouter_UDPPort
        '
        Me.lblBACnetRouter_UDPPort.AutoSize = True
        Me.lblBACnetRouter_UDPPort.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblBACnetRouter_UDPPort.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBACnetRouter_UDPPort.ForeColor = System.Drawing.Color.Black
        Me.lblBACnetRouter_UDPPort.Location = New System.Drawing.Point(2, 31)
        Me.lblBACnetRouter_UDPPort.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.lblBACnetRouter_UDPPort.Name = "lblBACnetRouter_UDPPort"
        Me.lblBACnetRouter_UDPPort.Size = New System.Drawing.Size(107, 22)
        Me.lblBACnetRouter_UDPPort.TabIndex = 2
        Me.lblBACnetRouter_UDPPort.Text = "UDP Port"
        Me.lblBACnetRouter_UDPPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtBACnetRouter_UDPPort
        '
        Me.txtBACnetRouter_UDPPort.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtBACnetRouter_UDPPort.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBACnetRouter_UDPPort.Location = New System.Drawing.Point(113, 31)
        Me.txtBACnetRouter_UDPPort.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.txtBACnetRouter_UDPPort.Name = "txtBACnetRouter_UDPPort"
        Me.txtBACnetRouter_UDPPort.Size = New System.Drawing.Size(580, 22)
        Me.txtBACnetRouter_UDPPort.TabIndex = 3
        '
        'lblBACnetRouter_NetworkNumber
        '
        Me.lblBACnetRouter_NetworkNumber.AutoSize = True
        Me.lblBACnetRouter_NetworkNumber.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblBACnetRouter_NetworkNumber.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBACnetRouter_NetworkNumber.ForeColor = System.Drawing.Color.Black
        Me.lblBACnetRouter_NetworkNumber.Location = New System.Drawing.Point(2, 59)
        Me.lblBACnetRouter_NetworkNumber.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.lblBACnetRouter_NetworkNumber.Name = "lblBACnetRouter_NetworkNumber"
        Me.lblBACnetRouter_NetworkNumber.Size = New System.Drawing.Size(107, 22)
        Me.lblBACnetRouter_NetworkNumber.TabIndex = 4
        Me.lblBACnetRouter_NetworkNumber.Text = "Network Number"
        Me.lblBACnetRouter_NetworkNumber.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtBACnetRouter_NetworkNumber
        '
        Me.txtBACnetRouter_NetworkNumber.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtBACnetRouter_NetworkNumber.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBACnetRouter_NetworkNumber.Location = New System.Drawing.Point(113, 59)
        Me.txtBACnetRouter_NetworkNumber.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.txtBACnetRouter_NetworkNumber.Name = "txtBACnetRouter_NetworkNumber"
        Me.txtBACnetRouter_NetworkNumber.Size = New System.Drawing.Size(580, 22)
        Me.txtBACnetRouter_NetworkNumber.TabIndex = 5
        '
        'lblBACnetRouter_NetworkInterface
        '
        Me.lblBACnetRouter_NetworkInterface.AutoSize = True
        Me.lblBACnetRouter_NetworkInterface.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblBACnetRouter_NetworkInterface.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBACnetRouter_NetworkInterface.ForeColor = System.Drawing.Color.Black
        Me.lblBACnetRouter_NetworkInterface.Location = New System.Drawing.Point(2, 87)
        Me.lblBACnetRouter_NetworkInterface.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.lblBACnetRouter_NetworkInterface.Name = "lblBACnetRouter_NetworkInterface"
        Me.lblBACnetRouter_NetworkInterface.Size = New System.Drawing.Size(107, 24)
        Me.lblBACnetRouter_NetworkInterface.TabIndex = 6
        Me.lblBACnetRouter_NetworkInterface.Text = "Network Interface"
        Me.lblBACnetRouter_NetworkInterface.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbBACnetRouter_NetworkInterface
        '
        Me.cmbBACnetRouter_NetworkInterface.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbBACnetRouter_NetworkInterface.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBACnetRouter_NetworkInterface.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmbBACnetRouter_NetworkInterface.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbBACnetRouter_NetworkInterface.FormattingEnabled = True
        Me.cmbBACnetRouter_NetworkInterface.Location = New System.Drawing.Point(113, 87)
        Me.cmbBACnetRouter_NetworkInterface.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.cmbBACnetRouter_NetworkInterface.Name = "cmbBACnetRouter_NetworkInterface"
        Me.cmbBACnetRouter_NetworkInterface.Size = New System.Drawing.Size(580, 24)
        Me.cmbBACnetRouter_NetworkInterface.Sorted = True
        Me.cmbBACnetRouter_NetworkInterface.TabIndex = 7
        '
        'tpgZigBee
        '
        Me.tpgZigBee.AutoScroll = True
        Me.tpgZigBee.BackColor = System.Drawing.SystemColors.Control
        Me.tpgZigBee.Controls.Add(Me.tlpZigBee)
        Me.tpgZigBee.ForeColor = System.Drawing.Color.Gray
        Me.tpgZigBee.Location = New System.Drawing.Point(4, 22)
        Me.tpgZigBee.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tpgZigBee.Name = "tpgZigBee"
        Me.tpgZigBee.Padding = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tpgZigBee.Size = New System.Drawing.Size(769, 340)
        Me.tpgZigBee.TabIndex = 4
        Me.tpgZigBee.Text = "ZigBee"
        '
        'tlpZigBee
        '
        Me.tlpZigBee.AutoSize = True
        Me.tlpZigBee.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpZigBee.ColumnCount = 4
        Me.tlpZigBee.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpZigBee.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpZigBee.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.tlpZigBee.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.tlpZigBee.Controls.Add(Me.lblZigBee_PANOffset, 0, 0)
        Me.tlpZigBee.Controls.Add(Me.txtZigBee_PANOffset, 1, 0)
        Me.tlpZigBee.Dock = System.Windows.Forms.DockStyle.Top
        Me.tlpZigBee.Location = New System.Drawing.Point(2, 3)
        Me.tlpZigBee.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tlpZigBee.Name = "tlpZigBee"
        Me.tlpZigBee.RowCount = 1
        Me.tlpZigBee.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpZigBee.Size = New System.Drawing.Size(765, 28)
        Me.tlpZigBee.TabIndex = 0
        '
        'lblZigBee_PANOffset
        '
        Me.lblZigBee_PANOffset.AutoSize = True
        Me.lblZigBee_PANOffset.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblZigBee_PANOffset.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblZigBee_PANOffset.ForeColor = System.Drawing.Color.Black
        Me.lblZigBee_PANOffset.Location = New System.Drawing.Point(2, 3)
        Me.lblZigBee_PANOffset.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.lblZigBee_PANOffset.Name = "lblZigBee_PANOffset"
        Me.lblZigBee_PANOffset.Size = New System.Drawing.Size(71, 22)
        Me.lblZigBee_PANOffset.TabIndex = 0
        Me.lblZigBee_PANOffset.Text = "PAN Offset"
        Me.lblZigBee_PANOffset.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtZigBee_PANOffset
        '
        Me.txtZigBee_PANOffset.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtZigBee_PANOffset.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtZigBee_PANOffset.Location = New System.Drawing.Point(77, 3)
        Me.txtZigBee_PANOffset.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.txtZigBee_PANOffset.Name = "txtZigBee_PANOffset"
        Me.txtZigBee_PANOffset.Size = New System.Drawing.Size(616, 22)
        Me.txtZigBee_PANOffset.TabIndex = 1
        Me.txtZigBee_PANOffset.Text = "0"
        '
        'tpgStep1
        '
        Me.tpgStep1.BackColor = System.Drawing.SystemColors.Control
        Me.tpgStep1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tpgStep1.Location = New System.Drawing.Point(4, 22)
        Me.tpgStep1.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tpgStep1.Name = "tpgStep1"
        Me.tpgStep1.Padding = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tpgStep1.Size = New System.Drawing.Size(1179, 472)
        Me.tpgStep1.TabIndex = 1
        Me.tpgStep1.Text = "Step 1"
        '
        'tpgStep2
        '
        Me.tpgStep2.BackColor = System.Drawing.SystemColors.Control
        Me.tpgStep2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tpgStep2.Location = New System.Drawing.Point(4, 22)
        Me.tpgStep2.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tpgStep2.Name = "tpgStep2"
        Me.tpgStep2.Padding = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tpgStep2.Size = New System.Drawing.Size(1179, 472)
        Me.tpgStep2.TabIndex = 2
        Me.tpgStep2.Text = "Step 2"
        '
        'FrmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(5.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1187, 637)
        Me.Controls.Add(Me.tlpMain)
        Me.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.msMain
        Me.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.Name = "FrmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "APLT Application and Parameters Loading Tool"
        Me.tlpMain.ResumeLayout(False)
        Me.tlpMain.PerformLayout()
        Me.tlpBotton.ResumeLayout(False)
        Me.tlpBotton.PerformLayout()
        Me.tlpProgress.ResumeLayout(False)
        Me.tlpProgress.PerformLayout()
        CType(Me.picResult, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picWarning, System.ComponentModel.ISupportInitialize).EndInit()
        Me.msMain.ResumeLayout(False)
        Me.msMain.PerformLayout()
        CType(Me.ErrorProvider, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ntabMain.ResumeLayout(False)
        Me.tpgStep0.ResumeLayout(False)
        Me.tlpStep0.ResumeLayout(False)
        Me.tlpStep0.PerformLayout()
        Me.grbToolMode.ResumeLayout(False)
        Me.grbToolMode.PerformLayout()
        Me.tlpToolMode.ResumeLayout(False)
        Me.tlpToolMode.PerformLayout()
        Me.slpMain.Panel1.ResumeLayout(False)
        Me.slpMain.Panel2.ResumeLayout(False)
        CType(Me.slpMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.slpMain.ResumeLayout(False)
        Me.grbLeftPanel.ResumeLayout(False)
        Me.grbLeftPanel.PerformLayout()
        Me.panLeftPanel.ResumeLayout(False)
        Me.panLeftPanel.PerformLayout()
        Me.tlpLeftPanel.ResumeLayout(False)
        Me.tlpLeftPanel.PerformLayout()
        Me.grbRightPanel.ResumeLayout(False)
        Me.ntabConnectionParams.ResumeLayout(False)
        Me.tpgDirectEthernet.ResumeLayout(False)
        Me.tpgDirectEthernet.PerformLayout()
        Me.tlpDirectEthernet.ResumeLayout(False)
        Me.tlpDirectEthernet.PerformLayout()
        Me.tpgNxEPassthru.ResumeLayout(False)
        Me.tpgNxEPassthru.PerformLayout()
        Me.tlpNxEPassthru.ResumeLayout(False)
        Me.tlpNxEPassthru.PerformLayout()
        Me.tpgBluetooth.ResumeLayout(False)
        Me.tpgBluetooth.PerformLayout()
        Me.tlpBluetooth.ResumeLayout(False)
        Me.tlpBluetooth.PerformLayout()
        Me.tpgBACnetRouter.ResumeLayout(False)
        Me.tpgBACnetRouter.PerformLayout()
        Me.tlpBACnetRouter.ResumeLayout(False)
        Me.tlpBACnetRouter.PerformLayout()
        Me.tlpBACnetRouter_Address.ResumeLayout(False)
        Me.tlpBACnetRouter_Address.PerformLayout()
        Me.tpgZigBee.ResumeLayout(False)
        Me.tpgZigBee.PerformLayout()
        Me.tlpZigBee.ResumeLayout(False)
        Me.tlpZigBee.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
