Imports System.Windows.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmPreference
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpBottom = New System.Windows.Forms.TableLayoutPanel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.tabMain = New System.Windows.Forms.TabControl()
        Me.tbpFilePath = New System.Windows.Forms.TabPage()
        Me.tlpFileAndPath = New System.Windows.Forms.TableLayoutPanel()
        Me.txtExportFolderPath = New System.Windows.Forms.TextBox()
        Me.lblExportFolderPath = New System.Windows.Forms.Label()
        Me.TxtImportFolderPath = New System.Windows.Forms.TextBox()
        Me.LblImportFolderPath = New System.Windows.Forms.Label()
        Me.BtnBrowse_ExportFolderPath = New System.Windows.Forms.Button()
        Me.btnBrowse_ImportFolderPath = New System.Windows.Forms.Button()
        Me.chkDiscoverAfterConnected = New System.Windows.Forms.CheckBox()
        Me.LblUploadFolderPath = New System.Windows.Forms.Label()
        Me.TxtUploadFolderPath = New System.Windows.Forms.TextBox()
        Me.BtnBrowse_UploadFolderPath = New System.Windows.Forms.Button()
        Me.RabMulticastDownload = New System.Windows.Forms.RadioButton()
        Me.RabLegacyDownload = New System.Windows.Forms.RadioButton()
        Me.GrbDownloadOptions = New System.Windows.Forms.GroupBox()
        Me.NtabDownloadMethod = New SolreTra.APLT.clsNoTabControl()
        Me.TpgMuticastDownload = New System.Windows.Forms.TabPage()
        Me.TlpMulticastDownload = New System.Windows.Forms.TableLayoutPanel()
        Me.LblIncludeFirmware = New System.Windows.Forms.Label()
        Me.CmbIncludeFirmware = New System.Windows.Forms.ComboBox()
        Me.LblTransferPreference = New System.Windows.Forms.Label()
        Me.ChkNeverMulticast = New System.Windows.Forms.CheckBox()
        Me.TpgLegacyDownload = New System.Windows.Forms.TabPage()
        Me.TlpLegacyDownload = New System.Windows.Forms.TableLayoutPanel()
        Me.lblMaxNumbParallelDownload = New System.Windows.Forms.Label()
        Me.nudMaxNumbParallelDownload = New System.Windows.Forms.NumericUpDown()
        Me.tbpDevListColumn = New System.Windows.Forms.TabPage()
        Me.tlpDevListColumn = New System.Windows.Forms.TableLayoutPanel()
        Me.lblActivateAfterTransfer = New System.Windows.Forms.Label()
        Me.lblActivateAfterTransferShow = New System.Windows.Forms.Label()
        Me.chkActivateAfterTransferShow = New System.Windows.Forms.CheckBox()
        Me.lblActivateAfterTransferDefault = New System.Windows.Forms.Label()
        Me.chkActivateAfterTransferDefault = New System.Windows.Forms.CheckBox()
        Me.lblEnableLogicWhenActivated = New System.Windows.Forms.Label()
        Me.lblEnableLogicWhenActivatedShow = New System.Windows.Forms.Label()
        Me.chkEnableLogicWhenActivatedShow = New System.Windows.Forms.CheckBox()
        Me.lblEnableLogicWhenActivatedDefault = New System.Windows.Forms.Label()
        Me.chkEnableLogicWhenActivatedDefault = New System.Windows.Forms.CheckBox()
        Me.tbpAdvanced = New System.Windows.Forms.TabPage()
        Me.tlpAdvanced = New System.Windows.Forms.TableLayoutPanel()
        Me.lblClearTempFiles = New System.Windows.Forms.Label()
        Me.ChkDeleteTmpCafFiles = New System.Windows.Forms.CheckBox()
        Me.LblDownloadingAttempts = New System.Windows.Forms.Label()
        Me.TlpMaxNumberOfAttempts = New System.Windows.Forms.TableLayoutPanel()
        Me.LblMaxNumberOfAttempts = New System.Windows.Forms.Label()
        Me.NudMaxNumberOfAttempts = New System.Windows.Forms.NumericUpDown()
        Me.ErrorProvider = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.FolderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog()
        Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.tlpMain.SuspendLayout()
        Me.tlpBottom.SuspendLayout()
        Me.tabMain.SuspendLayout()
        Me.tbpFilePath.SuspendLayout()
        Me.tlpFileAndPath.SuspendLayout()
        Me.GrbDownloadOptions.SuspendLayout()
        Me.NtabDownloadMethod.SuspendLayout()
        Me.TpgMuticastDownload.SuspendLayout()
        Me.TlpMulticastDownload.SuspendLayout()
        Me.TpgLegacyDownload.SuspendLayout()
        Me.TlpLegacyDownload.SuspendLayout()
        CType(Me.nudMaxNumbParallelDownload, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbpDevListColumn.SuspendLayout()
        Me.tlpDevListColumn.SuspendLayout()
        Me.tbpAdvanced.SuspendLayout()
        Me.tlpAdvanced.SuspendLayout()
        Me.TlpMaxNumberOfAttempts.SuspendLayout()
        CType(Me.NudMaxNumberOfAttempts, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ErrorProvider, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tlpMain
        '
        Me.tlpMain.ColumnCount = 1
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.Controls.Add(Me.tlpBottom, 0, 1)
        Me.tlpMain.Controls.Add(Me.tabMain, 0, 0)
        Me.tlpMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMain.Location = New System.Drawing.Point(0, 0)
        Me.tlpMain.Name = "tlpMain"
        Me.tlpMain.RowCount = 2
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.Size = New System.Drawing.Size(648, 467)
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
        Me.tlpBottom.Controls.Add(Me.btnCancel, 2, 0)
        Me.tlpBottom.Controls.Add(Me.btnOK, 1, 0)
        Me.tlpBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpBottom.Location = New System.Drawing.Point(3, 428)
        Me.tlpBottom.Name = "tlpBottom"
        Me.tlpBottom.RowCount = 1
        Me.tlpBottom.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpBottom.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        Me.tlpBottom.Size = New System.Drawing.Size(642, 36)
        Me.tlpBottom.TabIndex = 1
        '
        'btnCancel
        '
        Me.btnCancel.AutoSize = True
        Me.btnCancel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnCancel.BackColor = System.Drawing.SystemColors.ControlLight
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancel.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.Location = New System.Drawing.Point(549, 3)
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
        Me.btnOK.Location = New System.Drawing.Point(453, 3)
        Me.btnOK.MinimumSize = New System.Drawing.Size(90, 30)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(90, 30)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Tag = "Save && Close"
        Me.btnOK.Text = "Save && Close"
        Me.btnOK.UseVisualStyleBackColor = False
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.tbpFilePath)
        Me.tabMain.Controls.Add(Me.tbpDevListColumn)
        Me.tabMain.Controls.Add(Me.tbpAdvanced)
        Me.tabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabMain.ItemSize = New System.Drawing.Size(73, 25)
        Me.tabMain.Location = New System.Drawing.Point(3, 3)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.Size = New System.Drawing.Size(642, 419)
        Me.tabMain.TabIndex = 2
        '
        'tbpFilePath
        '
        Me.tbpFilePath.AutoScroll = True
        Me.tbpFilePath.BackColor = System.Drawing.SystemColors.Control
        Me.tbpFilePath.Controls.Add(Me.tlpFileAndPath)
        Me.tbpFilePath.Location = New System.Drawing.Point(4, 29)
        Me.tbpFilePath.Name = "tbpFilePath"
        Me.tbpFilePath.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpFilePath.Size = New System.Drawing.Size(634, 386)
        Me.tbpFilePath.TabIndex = 0
        Me.tbpFilePath.Tag = "Files & Path"
        Me.tbpFilePath.Text = "Files & Path"
        '
        'tlpFileAndPath
        '
        Me.tlpFileAndPath.AutoSize = True
        Me.tlpFileAndPath.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpFileAndPath.ColumnCount = 5
        Me.tlpFileAndPath.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpFileAndPath.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpFileAndPath.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpFileAndPath.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.tlpFileAndPath.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.tlpFileAndPath.Controls.Add(Me.txtExportFolderPath, 1, 1)
        Me.tlpFileAndPath.Controls.Add(Me.lblExportFolderPath, 1, 0)
        Me.tlpFileAndPath.Controls.Add(Me.TxtImportFolderPath, 1, 3)
        Me.tlpFileAndPath.Controls.Add(Me.LblImportFolderPath, 1, 2)
        Me.tlpFileAndPath.Controls.Add(Me.BtnBrowse_ExportFolderPath, 3, 1)
        Me.tlpFileAndPath.Controls.Add(Me.btnBrowse_ImportFolderPath, 3, 3)
        Me.tlpFileAndPath.Controls.Add(Me.chkDiscoverAfterConnected, 1, 6)
        Me.tlpFileAndPath.Controls.Add(Me.LblUploadFolderPath, 1, 4)
        Me.tlpFileAndPath.Controls.Add(Me.TxtUploadFolderPath, 1, 5)
        Me.tlpFileAndPath.Controls.Add(Me.BtnBrowse_UploadFolderPath, 3, 5)
        Me.tlpFileAndPath.Controls.Add(Me.RabMulticastDownload, 1, 8)
        Me.tlpFileAndPath.Controls.Add(Me.RabLegacyDownload, 2, 8)
        Me.tlpFileAndPath.Controls.Add(Me.GrbDownloadOptions, 1, 9)
        Me.tlpFileAndPath.Dock = System.Windows.Forms.DockStyle.Top
        Me.tlpFileAndPath.Location = New System.Drawing.Point(3, 3)
        Me.tlpFileAndPath.Name = "tlpFileAndPath"
        Me.tlpFileAndPath.RowCount = 10
        Me.tlpFileAndPath.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tlpFileAndPath.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpFileAndPath.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tlpFileAndPath.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpFileAndPath.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tlpFileAndPath.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpFileAndPath.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpFileAndPath.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.tlpFileAndPath.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpFileAndPath.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
        Me.tlpFileAndPath.Size = New System.Drawing.Size(628, 372)
        Me.tlpFileAndPath.TabIndex = 0
        '
        'txtExportFolderPath
        '
        Me.txtExportFolderPath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tlpFileAndPath.SetColumnSpan(Me.txtExportFolderPath, 2)
        Me.txtExportFolderPath.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtExportFolderPath.Location = New System.Drawing.Point(23, 28)
        Me.txtExportFolderPath.MaxLength = 260
        Me.txtExportFolderPath.Name = "txtExportFolderPath"
        Me.txtExportFolderPath.Size = New System.Drawing.Size(550, 22)
        Me.txtExportFolderPath.TabIndex = 1
        '
        'lblExportFolderPath
        '
        Me.lblExportFolderPath.AutoSize = True
        Me.tlpFileAndPath.SetColumnSpan(Me.lblExportFolderPath, 2)
        Me.lblExportFolderPath.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblExportFolderPath.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExportFolderPath.Location = New System.Drawing.Point(23, 3)
        Me.lblExportFolderPath.Margin = New System.Windows.Forms.Padding(3)
        Me.lblExportFolderPath.Name = "lblExportFolderPath"
        Me.lblExportFolderPath.Size = New System.Drawing.Size(550, 19)
        Me.lblExportFolderPath.TabIndex = 0
        Me.lblExportFolderPath.Tag = "Export Folder Path"
        Me.lblExportFolderPath.Text = "Export Folder Path"
        Me.lblExportFolderPath.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'TxtImportFolderPath
        '
        Me.TxtImportFolderPath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tlpFileAndPath.SetColumnSpan(Me.TxtImportFolderPath, 2)
        Me.TxtImportFolderPath.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtImportFolderPath.Location = New System.Drawing.Point(23, 81)
        Me.TxtImportFolderPath.MaxLength = 260
        Me.TxtImportFolderPath.Name = "TxtImportFolderPath"
        Me.TxtImportFolderPath.Size = New System.Drawing.Size(550, 22)
        Me.TxtImportFolderPath.TabIndex = 3
        '
        'LblImportFolderPath
        '
        Me.LblImportFolderPath.AutoSize = True
        Me.tlpFileAndPath.SetColumnSpan(Me.LblImportFolderPath, 2)
        Me.LblImportFolderPath.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblImportFolderPath.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblImportFolderPath.Location = New System.Drawing.Point(23, 56)
        Me.LblImportFolderPath.Margin = New System.Windows.Forms.Padding(3)
        Me.LblImportFolderPath.Name = "LblImportFolderPath"
        Me.LblImportFolderPath.Size = New System.Drawing.Size(550, 19)
        Me.LblImportFolderPath.TabIndex = 2
        Me.LblImportFolderPath.Tag = "Import Folder Path"
        Me.LblImportFolderPath.Text = "Import Folder Path"
        Me.LblImportFolderPath.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'BtnBrowse_ExportFolderPath
        '
        Me.BtnBrowse_ExportFolderPath.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BtnBrowse_ExportFolderPath.BackColor = System.Drawing.SystemColors.ControlLight
        Me.BtnBrowse_ExportFolderPath.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnBrowse_ExportFolderPath.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnBrowse_ExportFolderPath.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnBrowse_ExportFolderPath.Location = New System.Drawing.Point(579, 28)
        Me.BtnBrowse_ExportFolderPath.Name = "BtnBrowse_ExportFolderPath"
        Me.BtnBrowse_ExportFolderPath.Size = New System.Drawing.Size(24, 22)
        Me.BtnBrowse_ExportFolderPath.TabIndex = 23
        Me.BtnBrowse_ExportFolderPath.Text = "..."
        Me.BtnBrowse_ExportFolderPath.UseVisualStyleBackColor = False
        '
        'btnBrowse_ImportFolderPath
        '
        Me.btnBrowse_ImportFolderPath.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnBrowse_ImportFolderPath.BackColor = System.Drawing.SystemColors.ControlLight
        Me.btnBrowse_ImportFolderPath.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnBrowse_ImportFolderPath.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBrowse_ImportFolderPath.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBrowse_ImportFolderPath.Location = New System.Drawing.Point(579, 81)
        Me.btnBrowse_ImportFolderPath.Name = "btnBrowse_ImportFolderPath"
        Me.btnBrowse_ImportFolderPath.Size = New System.Drawing.Size(24, 22)
        Me.btnBrowse_ImportFolderPath.TabIndex = 24
        Me.btnBrowse_ImportFolderPath.Text = "..."
        Me.btnBrowse_ImportFolderPath.UseVisualStyleBackColor = False
        '
        'chkDiscoverAfterConnected
        '
        Me.chkDiscoverAfterConnected.AutoSize = True
        Me.tlpFileAndPath.SetColumnSpan(Me.chkDiscoverAfterConnected, 2)
        Me.chkDiscoverAfterConnected.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkDiscoverAfterConnected.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDiscoverAfterConnected.Location = New System.Drawing.Point(23, 162)
        Me.chkDiscoverAfterConnected.MinimumSize = New System.Drawing.Size(0, 22)
        Me.chkDiscoverAfterConnected.Name = "chkDiscoverAfterConnected"
        Me.chkDiscoverAfterConnected.Size = New System.Drawing.Size(550, 22)
        Me.chkDiscoverAfterConnected.TabIndex = 29
        Me.chkDiscoverAfterConnected.Text = "Discover devices after connected"
        Me.chkDiscoverAfterConnected.UseVisualStyleBackColor = True
        '
        'LblUploadFolderPath
        '
        Me.LblUploadFolderPath.AutoSize = True
        Me.tlpFileAndPath.SetColumnSpan(Me.LblUploadFolderPath, 2)
        Me.LblUploadFolderPath.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblUploadFolderPath.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblUploadFolderPath.Location = New System.Drawing.Point(23, 109)
        Me.LblUploadFolderPath.Margin = New System.Windows.Forms.Padding(3)
        Me.LblUploadFolderPath.Name = "LblUploadFolderPath"
        Me.LblUploadFolderPath.Size = New System.Drawing.Size(550, 19)
        Me.LblUploadFolderPath.TabIndex = 31
        Me.LblUploadFolderPath.Text = "Upload Folder Path"
        Me.LblUploadFolderPath.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'TxtUploadFolderPath
        '
        Me.tlpFileAndPath.SetColumnSpan(Me.TxtUploadFolderPath, 2)
        Me.TxtUploadFolderPath.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtUploadFolderPath.Location = New System.Drawing.Point(23, 134)
        Me.TxtUploadFolderPath.Name = "TxtUploadFolderPath"
        Me.TxtUploadFolderPath.Size = New System.Drawing.Size(550, 22)
        Me.TxtUploadFolderPath.TabIndex = 32
        '
        'BtnBrowse_UploadFolderPath
        '
        Me.BtnBrowse_UploadFolderPath.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BtnBrowse_UploadFolderPath.BackColor = System.Drawing.SystemColors.ControlLight
        Me.BtnBrowse_UploadFolderPath.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnBrowse_UploadFolderPath.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnBrowse_UploadFolderPath.Location = New System.Drawing.Point(579, 134)
        Me.BtnBrowse_UploadFolderPath.Name = "BtnBrowse_UploadFolderPath"
        Me.BtnBrowse_UploadFolderPath.Size = New System.Drawing.Size(24, 22)
        Me.BtnBrowse_UploadFolderPath.TabIndex = 23
        Me.BtnBrowse_UploadFolderPath.Text = "..."
        Me.BtnBrowse_UploadFolderPath.UseVisualStyleBackColor = False
        '
        'RabMulticastDownload
        '
        Me.RabMulticastDownload.AutoSize = True
        Me.RabMulticastDownload.Checked = True
        Me.RabMulticastDownload.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RabMulticastDownload.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RabMulticastDownload.Location = New System.Drawing.Point(23, 200)
        Me.RabMulticastDownload.Name = "RabMulticastDownload"
        Me.RabMulticastDownload.Size = New System.Drawing.Size(272, 19)
        Me.RabMulticastDownload.TabIndex = 33
        Me.RabMulticastDownload.TabStop = True
        Me.RabMulticastDownload.Text = "Use Multicast Download method"
        Me.RabMulticastDownload.UseVisualStyleBackColor = True
        '
        'RabLegacyDownload
        '
        Me.RabLegacyDownload.AutoSize = True
        Me.RabLegacyDownload.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RabLegacyDownload.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RabLegacyDownload.Location = New System.Drawing.Point(301, 200)
        Me.RabLegacyDownload.Name = "RabLegacyDownload"
        Me.RabLegacyDownload.Size = New System.Drawing.Size(272, 19)
        Me.RabLegacyDownload.TabIndex = 34
        Me.RabLegacyDownload.Text = "Use Legacy Download method"
        Me.RabLegacyDownload.UseVisualStyleBackColor = True
        '
        'GrbDownloadOptions
        '
        Me.tlpFileAndPath.SetColumnSpan(Me.GrbDownloadOptions, 2)
        Me.GrbDownloadOptions.Controls.Add(Me.NtabDownloadMethod)
        Me.GrbDownloadOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GrbDownloadOptions.Location = New System.Drawing.Point(23, 225)
        Me.GrbDownloadOptions.Name = "GrbDownloadOptions"
        Me.GrbDownloadOptions.Size = New System.Drawing.Size(550, 144)
        Me.GrbDownloadOptions.TabIndex = 35
        Me.GrbDownloadOptions.TabStop = False
        Me.GrbDownloadOptions.Text = "Default options"
        '
        'NtabDownloadMethod
        '
        Me.NtabDownloadMethod.Controls.Add(Me.TpgMuticastDownload)
        Me.NtabDownloadMethod.Controls.Add(Me.TpgLegacyDownload)
        Me.NtabDownloadMethod.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NtabDownloadMethod.HideTabButton = False
        Me.NtabDownloadMethod.ItemSize = New System.Drawing.Size(62, 18)
        Me.NtabDownloadMethod.Location = New System.Drawing.Point(3, 18)
        Me.NtabDownloadMethod.Name = "NtabDownloadMethod"
        Me.NtabDownloadMethod.SelectedIndex = 0
        Me.NtabDownloadMethod.Size = New System.Drawing.Size(544, 123)
        Me.NtabDownloadMethod.TabIndex = 35
        '
        'TpgMuticastDownload
        '
        Me.TpgMuticastDownload.BackColor = System.Drawing.SystemColors.Control
        Me.TpgMuticastDownload.Controls.Add(Me.TlpMulticastDownload)
        Me.TpgMuticastDownload.Location = New System.Drawing.Point(4, 22)
        Me.TpgMuticastDownload.Name = "TpgMuticastDownload"
        Me.TpgMuticastDownload.Padding = New System.Windows.Forms.Padding(3)
        Me.TpgMuticastDownload.Size = New System.Drawing.Size(536, 97)
        Me.TpgMuticastDownload.TabIndex = 1
        Me.TpgMuticastDownload.Text = "Multicast Download"
        '
        'TlpMulticastDownload
        '
        Me.TlpMulticastDownload.AutoSize = True
        Me.TlpMulticastDownload.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TlpMulticastDownload.ColumnCount = 2
        Me.TlpMulticastDownload.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TlpMulticastDownload.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TlpMulticastDownload.Controls.Add(Me.LblIncludeFirmware, 0, 0)
        Me.TlpMulticastDownload.Controls.Add(Me.CmbIncludeFirmware, 1, 0)
        Me.TlpMulticastDownload.Controls.Add(Me.LblTransferPreference, 0, 1)
        Me.TlpMulticastDownload.Controls.Add(Me.ChkNeverMulticast, 1, 1)
        Me.TlpMulticastDownload.Dock = System.Windows.Forms.DockStyle.Top
        Me.TlpMulticastDownload.Location = New System.Drawing.Point(3, 3)
        Me.TlpMulticastDownload.Name = "TlpMulticastDownload"
        Me.TlpMulticastDownload.RowCount = 2
        Me.TlpMulticastDownload.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TlpMulticastDownload.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TlpMulticastDownload.Size = New System.Drawing.Size(530, 58)
        Me.TlpMulticastDownload.TabIndex = 0
        '
        'LblIncludeFirmware
        '
        Me.LblIncludeFirmware.AutoSize = True
        Me.LblIncludeFirmware.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblIncludeFirmware.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblIncludeFirmware.Location = New System.Drawing.Point(3, 3)
        Me.LblIncludeFirmware.Margin = New System.Windows.Forms.Padding(3)
        Me.LblIncludeFirmware.Name = "LblIncludeFirmware"
        Me.LblIncludeFirmware.Size = New System.Drawing.Size(98, 23)
        Me.LblIncludeFirmware.TabIndex = 0
        Me.LblIncludeFirmware.Text = "Include Firmware"
        Me.LblIncludeFirmware.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CmbIncludeFirmware
        '
        Me.CmbIncludeFirmware.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CmbIncludeFirmware.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbIncludeFirmware.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.CmbIncludeFirmware.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmbIncludeFirmware.FormattingEnabled = True
        Me.CmbIncludeFirmware.Items.AddRange(New Object() {"0 - Never", "1 - Required Only", "2 - Upgrade Only", "3 - Always"})
        Me.CmbIncludeFirmware.Location = New System.Drawing.Point(107, 3)
        Me.CmbIncludeFirmware.Name = "CmbIncludeFirmware"
        Me.CmbIncludeFirmware.Size = New System.Drawing.Size(420, 23)
        Me.CmbIncludeFirmware.TabIndex = 2
        '
        'LblTransferPreference
        '
        Me.LblTransferPreference.AutoSize = True
        Me.LblTransferPreference.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblTransferPreference.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblTransferPreference.Location = New System.Drawing.Point(3, 32)
        Me.LblTransferPreference.Margin = New System.Windows.Forms.Padding(3)
        Me.LblTransferPreference.Name = "LblTransferPreference"
        Me.LblTransferPreference.Size = New System.Drawing.Size(98, 23)
        Me.LblTransferPreference.TabIndex = 1
        Me.LblTransferPreference.Text = "Never Muticast"
        Me.LblTransferPreference.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ChkNeverMulticast
        '
        Me.ChkNeverMulticast.AutoSize = True
        Me.ChkNeverMulticast.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChkNeverMulticast.Location = New System.Drawing.Point(110, 32)
        Me.ChkNeverMulticast.Margin = New System.Windows.Forms.Padding(6, 3, 3, 3)
        Me.ChkNeverMulticast.MinimumSize = New System.Drawing.Size(0, 23)
        Me.ChkNeverMulticast.Name = "ChkNeverMulticast"
        Me.ChkNeverMulticast.Size = New System.Drawing.Size(417, 23)
        Me.ChkNeverMulticast.TabIndex = 3
        Me.ChkNeverMulticast.UseVisualStyleBackColor = True
        '
        'TpgLegacyDownload
        '
        Me.TpgLegacyDownload.BackColor = System.Drawing.SystemColors.Control
        Me.TpgLegacyDownload.Controls.Add(Me.TlpLegacyDownload)
        Me.TpgLegacyDownload.Location = New System.Drawing.Point(4, 22)
        Me.TpgLegacyDownload.Name = "TpgLegacyDownload"
        Me.TpgLegacyDownload.Padding = New System.Windows.Forms.Padding(3)
        Me.TpgLegacyDownload.Size = New System.Drawing.Size(536, 97)
        Me.TpgLegacyDownload.TabIndex = 0
        Me.TpgLegacyDownload.Text = "Legacy Download"
        '
        'TlpLegacyDownload
        '
        Me.TlpLegacyDownload.AutoSize = True
        Me.TlpLegacyDownload.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TlpLegacyDownload.ColumnCount = 2
        Me.TlpLegacyDownload.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TlpLegacyDownload.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TlpLegacyDownload.Controls.Add(Me.lblMaxNumbParallelDownload, 0, 0)
        Me.TlpLegacyDownload.Controls.Add(Me.nudMaxNumbParallelDownload, 1, 0)
        Me.TlpLegacyDownload.Dock = System.Windows.Forms.DockStyle.Top
        Me.TlpLegacyDownload.Location = New System.Drawing.Point(3, 3)
        Me.TlpLegacyDownload.Name = "TlpLegacyDownload"
        Me.TlpLegacyDownload.RowCount = 1
        Me.TlpLegacyDownload.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TlpLegacyDownload.Size = New System.Drawing.Size(530, 29)
        Me.TlpLegacyDownload.TabIndex = 0
        '
        'lblMaxNumbParallelDownload
        '
        Me.lblMaxNumbParallelDownload.AutoSize = True
        Me.lblMaxNumbParallelDownload.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMaxNumbParallelDownload.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMaxNumbParallelDownload.Location = New System.Drawing.Point(3, 3)
        Me.lblMaxNumbParallelDownload.Margin = New System.Windows.Forms.Padding(3)
        Me.lblMaxNumbParallelDownload.Name = "lblMaxNumbParallelDownload"
        Me.lblMaxNumbParallelDownload.Size = New System.Drawing.Size(194, 23)
        Me.lblMaxNumbParallelDownload.TabIndex = 4
        Me.lblMaxNumbParallelDownload.Tag = "Estimate Root Path"
        Me.lblMaxNumbParallelDownload.Text = "Max Number of Parallel Downloads"
        Me.lblMaxNumbParallelDownload.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'nudMaxNumbParallelDownload
        '
        Me.nudMaxNumbParallelDownload.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.nudMaxNumbParallelDownload.Dock = System.Windows.Forms.DockStyle.Fill
        Me.nudMaxNumbParallelDownload.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nudMaxNumbParallelDownload.Location = New System.Drawing.Point(203, 3)
        Me.nudMaxNumbParallelDownload.Maximum = New Decimal(New Integer() {32, 0, 0, 0})
        Me.nudMaxNumbParallelDownload.Minimum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.nudMaxNumbParallelDownload.Name = "nudMaxNumbParallelDownload"
        Me.nudMaxNumbParallelDownload.Size = New System.Drawing.Size(324, 23)
        Me.nudMaxNumbParallelDownload.TabIndex = 30
        Me.nudMaxNumbParallelDownload.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'tbpDevListColumn
        '
        Me.tbpDevListColumn.BackColor = System.Drawing.SystemColors.Control
        Me.tbpDevListColumn.Controls.Add(Me.tlpDevListColumn)
        Me.tbpDevListColumn.Location = New System.Drawing.Point(4, 29)
        Me.tbpDevListColumn.Name = "tbpDevListColumn"
        Me.tbpDevListColumn.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpDevListColumn.Size = New System.Drawing.Size(634, 386)
        Me.tbpDevListColumn.TabIndex = 1
        Me.tbpDevListColumn.Text = "Device List Columns"
        '
        'tlpDevListColumn
        '
        Me.tlpDevListColumn.ColumnCount = 9
        Me.tlpDevListColumn.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpDevListColumn.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpDevListColumn.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpDevListColumn.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpDevListColumn.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpDevListColumn.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpDevListColumn.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpDevListColumn.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.tlpDevListColumn.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpDevListColumn.Controls.Add(Me.lblActivateAfterTransfer, 1, 0)
        Me.tlpDevListColumn.Controls.Add(Me.lblActivateAfterTransferShow, 2, 1)
        Me.tlpDevListColumn.Controls.Add(Me.chkActivateAfterTransferShow, 3, 1)
        Me.tlpDevListColumn.Controls.Add(Me.lblActivateAfterTransferDefault, 4, 1)
        Me.tlpDevListColumn.Controls.Add(Me.chkActivateAfterTransferDefault, 5, 1)
        Me.tlpDevListColumn.Controls.Add(Me.lblEnableLogicWhenActivated, 1, 3)
        Me.tlpDevListColumn.Controls.Add(Me.lblEnableLogicWhenActivatedShow, 2, 4)
        Me.tlpDevListColumn.Controls.Add(Me.chkEnableLogicWhenActivatedShow, 3, 4)
        Me.tlpDevListColumn.Controls.Add(Me.lblEnableLogicWhenActivatedDefault, 4, 4)
        Me.tlpDevListColumn.Controls.Add(Me.chkEnableLogicWhenActivatedDefault, 5, 4)
        Me.tlpDevListColumn.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpDevListColumn.Location = New System.Drawing.Point(3, 3)
        Me.tlpDevListColumn.Name = "tlpDevListColumn"
        Me.tlpDevListColumn.RowCount = 7
        Me.tlpDevListColumn.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tlpDevListColumn.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tlpDevListColumn.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.tlpDevListColumn.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tlpDevListColumn.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tlpDevListColumn.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpDevListColumn.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpDevListColumn.Size = New System.Drawing.Size(628, 380)
        Me.tlpDevListColumn.TabIndex = 0
        '
        'lblActivateAfterTransfer
        '
        Me.lblActivateAfterTransfer.AutoSize = True
        Me.tlpDevListColumn.SetColumnSpan(Me.lblActivateAfterTransfer, 7)
        Me.lblActivateAfterTransfer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblActivateAfterTransfer.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblActivateAfterTransfer.Location = New System.Drawing.Point(23, 3)
        Me.lblActivateAfterTransfer.Margin = New System.Windows.Forms.Padding(3)
        Me.lblActivateAfterTransfer.Name = "lblActivateAfterTransfer"
        Me.lblActivateAfterTransfer.Size = New System.Drawing.Size(582, 19)
        Me.lblActivateAfterTransfer.TabIndex = 0
        Me.lblActivateAfterTransfer.Text = "Activate After Transfer"
        Me.lblActivateAfterTransfer.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'lblActivateAfterTransferShow
        '
        Me.lblActivateAfterTransferShow.AutoSize = True
        Me.lblActivateAfterTransferShow.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblActivateAfterTransferShow.Location = New System.Drawing.Point(43, 28)
        Me.lblActivateAfterTransferShow.Margin = New System.Windows.Forms.Padding(3)
        Me.lblActivateAfterTransferShow.Name = "lblActivateAfterTransferShow"
        Me.lblActivateAfterTransferShow.Size = New System.Drawing.Size(79, 19)
        Me.lblActivateAfterTransferShow.TabIndex = 1
        Me.lblActivateAfterTransferShow.Text = "Show Column"
        Me.lblActivateAfterTransferShow.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkActivateAfterTransferShow
        '
        Me.chkActivateAfterTransferShow.AutoSize = True
        Me.chkActivateAfterTransferShow.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkActivateAfterTransferShow.Location = New System.Drawing.Point(128, 29)
        Me.chkActivateAfterTransferShow.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.chkActivateAfterTransferShow.MaximumSize = New System.Drawing.Size(50, 0)
        Me.chkActivateAfterTransferShow.MinimumSize = New System.Drawing.Size(50, 0)
        Me.chkActivateAfterTransferShow.Name = "chkActivateAfterTransferShow"
        Me.chkActivateAfterTransferShow.Size = New System.Drawing.Size(50, 18)
        Me.chkActivateAfterTransferShow.TabIndex = 2
        Me.chkActivateAfterTransferShow.UseVisualStyleBackColor = True
        '
        'lblActivateAfterTransferDefault
        '
        Me.lblActivateAfterTransferDefault.AutoSize = True
        Me.lblActivateAfterTransferDefault.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblActivateAfterTransferDefault.Location = New System.Drawing.Point(184, 28)
        Me.lblActivateAfterTransferDefault.Margin = New System.Windows.Forms.Padding(3)
        Me.lblActivateAfterTransferDefault.Name = "lblActivateAfterTransferDefault"
        Me.lblActivateAfterTransferDefault.Size = New System.Drawing.Size(76, 19)
        Me.lblActivateAfterTransferDefault.TabIndex = 3
        Me.lblActivateAfterTransferDefault.Text = "Default Value"
        Me.lblActivateAfterTransferDefault.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkActivateAfterTransferDefault
        '
        Me.chkActivateAfterTransferDefault.AutoSize = True
        Me.chkActivateAfterTransferDefault.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkActivateAfterTransferDefault.Location = New System.Drawing.Point(266, 29)
        Me.chkActivateAfterTransferDefault.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.chkActivateAfterTransferDefault.MaximumSize = New System.Drawing.Size(50, 0)
        Me.chkActivateAfterTransferDefault.MinimumSize = New System.Drawing.Size(50, 0)
        Me.chkActivateAfterTransferDefault.Name = "chkActivateAfterTransferDefault"
        Me.chkActivateAfterTransferDefault.Size = New System.Drawing.Size(50, 18)
        Me.chkActivateAfterTransferDefault.TabIndex = 4
        Me.chkActivateAfterTransferDefault.UseVisualStyleBackColor = True
        '
        'lblEnableLogicWhenActivated
        '
        Me.lblEnableLogicWhenActivated.AutoSize = True
        Me.tlpDevListColumn.SetColumnSpan(Me.lblEnableLogicWhenActivated, 7)
        Me.lblEnableLogicWhenActivated.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblEnableLogicWhenActivated.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEnableLogicWhenActivated.Location = New System.Drawing.Point(23, 63)
        Me.lblEnableLogicWhenActivated.Margin = New System.Windows.Forms.Padding(3)
        Me.lblEnableLogicWhenActivated.Name = "lblEnableLogicWhenActivated"
        Me.lblEnableLogicWhenActivated.Size = New System.Drawing.Size(582, 19)
        Me.lblEnableLogicWhenActivated.TabIndex = 5
        Me.lblEnableLogicWhenActivated.Text = "Enable Logic when Activated"
        Me.lblEnableLogicWhenActivated.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'lblEnableLogicWhenActivatedShow
        '
        Me.lblEnableLogicWhenActivatedShow.AutoSize = True
        Me.lblEnableLogicWhenActivatedShow.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblEnableLogicWhenActivatedShow.Location = New System.Drawing.Point(43, 88)
        Me.lblEnableLogicWhenActivatedShow.Margin = New System.Windows.Forms.Padding(3)
        Me.lblEnableLogicWhenActivatedShow.Name = "lblEnableLogicWhenActivatedShow"
        Me.lblEnableLogicWhenActivatedShow.Size = New System.Drawing.Size(79, 19)
        Me.lblEnableLogicWhenActivatedShow.TabIndex = 6
        Me.lblEnableLogicWhenActivatedShow.Text = "Show Column"
        Me.lblEnableLogicWhenActivatedShow.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkEnableLogicWhenActivatedShow
        '
        Me.chkEnableLogicWhenActivatedShow.AutoSize = True
        Me.chkEnableLogicWhenActivatedShow.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkEnableLogicWhenActivatedShow.Location = New System.Drawing.Point(128, 89)
        Me.chkEnableLogicWhenActivatedShow.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.chkEnableLogicWhenActivatedShow.MinimumSize = New System.Drawing.Size(50, 0)
        Me.chkEnableLogicWhenActivatedShow.Name = "chkEnableLogicWhenActivatedShow"
        Me.chkEnableLogicWhenActivatedShow.Size = New System.Drawing.Size(50, 18)
        Me.chkEnableLogicWhenActivatedShow.TabIndex = 7
        Me.chkEnableLogicWhenActivatedShow.UseVisualStyleBackColor = True
        '
        'lblEnableLogicWhenActivatedDefault
        '
        Me.lblEnableLogicWhenActivatedDefault.AutoSize = True
        Me.lblEnableLogicWhenActivatedDefault.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblEnableLogicWhenActivatedDefault.Location = New System.Drawing.Point(184, 88)
        Me.lblEnableLogicWhenActivatedDefault.Margin = New System.Windows.Forms.Padding(3)
        Me.lblEnableLogicWhenActivatedDefault.Name = "lblEnableLogicWhenActivatedDefault"
        Me.lblEnableLogicWhenActivatedDefault.Size = New System.Drawing.Size(76, 19)
        Me.lblEnableLogicWhenActivatedDefault.TabIndex = 8
        Me.lblEnableLogicWhenActivatedDefault.Text = "Default Value"
        Me.lblEnableLogicWhenActivatedDefault.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkEnableLogicWhenActivatedDefault
        '
        Me.chkEnableLogicWhenActivatedDefault.AutoSize = True
        Me.chkEnableLogicWhenActivatedDefault.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkEnableLogicWhenActivatedDefault.Location = New System.Drawing.Point(266, 89)
        Me.chkEnableLogicWhenActivatedDefault.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.chkEnableLogicWhenActivatedDefault.MinimumSize = New System.Drawing.Size(50, 0)
        Me.chkEnableLogicWhenActivatedDefault.Name = "chkEnableLogicWhenActivatedDefault"
        Me.chkEnableLogicWhenActivatedDefault.Size = New System.Drawing.Size(50, 18)
        Me.chkEnableLogicWhenActivatedDefault.TabIndex = 9
        Me.chkEnableLogicWhenActivatedDefault.UseVisualStyleBackColor = True
        '
        'tbpAdvanced
        '
        Me.tbpAdvanced.BackColor = System.Drawing.SystemColors.Control
        Me.tbpAdvanced.Controls.Add(Me.tlpAdvanced)
        Me.tbpAdvanced.Location = New System.Drawing.Point(4, 29)
        Me.tbpAdvanced.Name = "tbpAdvanced"
        Me.tbpAdvanced.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpAdvanced.Size = New System.Drawing.Size(634, 386)
        Me.tbpAdvanced.TabIndex = 2
        Me.tbpAdvanced.Text = "Advanced"
        '
        'tlpAdvanced
        '
        Me.tlpAdvanced.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpAdvanced.ColumnCount = 4
        Me.tlpAdvanced.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpAdvanced.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpAdvanced.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpAdvanced.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpAdvanced.Controls.Add(Me.lblClearTempFiles, 1, 0)
        Me.tlpAdvanced.Controls.Add(Me.ChkDeleteTmpCafFiles, 2, 1)
        Me.tlpAdvanced.Controls.Add(Me.LblDownloadingAttempts, 1, 3)
        Me.tlpAdvanced.Controls.Add(Me.TlpMaxNumberOfAttempts, 2, 4)
        Me.tlpAdvanced.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpAdvanced.Location = New System.Drawing.Point(3, 3)
        Me.tlpAdvanced.Name = "tlpAdvanced"
        Me.tlpAdvanced.RowCount = 6
        Me.tlpAdvanced.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tlpAdvanced.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tlpAdvanced.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.tlpAdvanced.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tlpAdvanced.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.tlpAdvanced.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpAdvanced.Size = New System.Drawing.Size(628, 380)
        Me.tlpAdvanced.TabIndex = 0
        '
        'lblClearTempFiles
        '
        Me.lblClearTempFiles.AutoSize = True
        Me.tlpAdvanced.SetColumnSpan(Me.lblClearTempFiles, 2)
        Me.lblClearTempFiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblClearTempFiles.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblClearTempFiles.Location = New System.Drawing.Point(23, 3)
        Me.lblClearTempFiles.Margin = New System.Windows.Forms.Padding(3)
        Me.lblClearTempFiles.Name = "lblClearTempFiles"
        Me.lblClearTempFiles.Size = New System.Drawing.Size(582, 19)
        Me.lblClearTempFiles.TabIndex = 0
        Me.lblClearTempFiles.Text = "Temporary caf files"
        Me.lblClearTempFiles.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'ChkDeleteTmpCafFiles
        '
        Me.ChkDeleteTmpCafFiles.AutoSize = True
        Me.ChkDeleteTmpCafFiles.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ChkDeleteTmpCafFiles.Dock = System.Windows.Forms.DockStyle.Left
        Me.ChkDeleteTmpCafFiles.Location = New System.Drawing.Point(43, 29)
        Me.ChkDeleteTmpCafFiles.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.ChkDeleteTmpCafFiles.Name = "ChkDeleteTmpCafFiles"
        Me.ChkDeleteTmpCafFiles.Size = New System.Drawing.Size(159, 18)
        Me.ChkDeleteTmpCafFiles.TabIndex = 1
        Me.ChkDeleteTmpCafFiles.Text = "Delete after downloading"
        Me.ChkDeleteTmpCafFiles.UseVisualStyleBackColor = True
        '
        'LblDownloadingAttempts
        '
        Me.LblDownloadingAttempts.AutoSize = True
        Me.tlpAdvanced.SetColumnSpan(Me.LblDownloadingAttempts, 2)
        Me.LblDownloadingAttempts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblDownloadingAttempts.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblDownloadingAttempts.Location = New System.Drawing.Point(23, 63)
        Me.LblDownloadingAttempts.Margin = New System.Windows.Forms.Padding(3)
        Me.LblDownloadingAttempts.Name = "LblDownloadingAttempts"
        Me.LblDownloadingAttempts.Size = New System.Drawing.Size(582, 19)
        Me.LblDownloadingAttempts.TabIndex = 0
        Me.LblDownloadingAttempts.Text = "Downloading / Uploading Attempts"
        Me.LblDownloadingAttempts.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'TlpMaxNumberOfAttempts
        '
        Me.TlpMaxNumberOfAttempts.ColumnCount = 2
        Me.TlpMaxNumberOfAttempts.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TlpMaxNumberOfAttempts.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TlpMaxNumberOfAttempts.Controls.Add(Me.LblMaxNumberOfAttempts, 0, 0)
        Me.TlpMaxNumberOfAttempts.Controls.Add(Me.NudMaxNumberOfAttempts, 1, 0)
        Me.TlpMaxNumberOfAttempts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TlpMaxNumberOfAttempts.Location = New System.Drawing.Point(40, 85)
        Me.TlpMaxNumberOfAttempts.Margin = New System.Windows.Forms.Padding(0)
        Me.TlpMaxNumberOfAttempts.Name = "TlpMaxNumberOfAttempts"
        Me.TlpMaxNumberOfAttempts.RowCount = 1
        Me.TlpMaxNumberOfAttempts.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TlpMaxNumberOfAttempts.Size = New System.Drawing.Size(568, 25)
        Me.TlpMaxNumberOfAttempts.TabIndex = 2
        '
        'LblMaxNumberOfAttempts
        '
        Me.LblMaxNumberOfAttempts.AutoSize = True
        Me.LblMaxNumberOfAttempts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblMaxNumberOfAttempts.Location = New System.Drawing.Point(3, 3)
        Me.LblMaxNumberOfAttempts.Margin = New System.Windows.Forms.Padding(3)
        Me.LblMaxNumberOfAttempts.Name = "LblMaxNumberOfAttempts"
        Me.LblMaxNumberOfAttempts.Size = New System.Drawing.Size(135, 19)
        Me.LblMaxNumberOfAttempts.TabIndex = 0
        Me.LblMaxNumberOfAttempts.Text = "Max Number of Attempts"
        Me.LblMaxNumberOfAttempts.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'NudMaxNumberOfAttempts
        '
        Me.NudMaxNumberOfAttempts.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.NudMaxNumberOfAttempts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NudMaxNumberOfAttempts.Location = New System.Drawing.Point(144, 3)
        Me.NudMaxNumberOfAttempts.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NudMaxNumberOfAttempts.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NudMaxNumberOfAttempts.Name = "NudMaxNumberOfAttempts"
        Me.NudMaxNumberOfAttempts.Size = New System.Drawing.Size(421, 22)
        Me.NudMaxNumberOfAttempts.TabIndex = 1
        Me.NudMaxNumberOfAttempts.Value = New Decimal(New Integer() {3, 0, 0, 0})
        '
        'ErrorProvider
        '
        Me.ErrorProvider.ContainerControl = Me
        '
        'OpenFileDialog
        '
        Me.OpenFileDialog.FileName = "OpenFileDialog1"
        '
        'FrmPreference
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(648, 467)
        Me.Controls.Add(Me.tlpMain)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmPreference"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "Preferences"
        Me.Text = "Preferences"
        Me.tlpMain.ResumeLayout(False)
        Me.tlpMain.PerformLayout()
        Me.tlpBottom.ResumeLayout(False)
        Me.tlpBottom.PerformLayout()
        Me.tabMain.ResumeLayout(False)
        Me.tbpFilePath.ResumeLayout(False)
        Me.tbpFilePath.PerformLayout()
        Me.tlpFileAndPath.ResumeLayout(False)
        Me.tlpFileAndPath.PerformLayout()
        Me.GrbDownloadOptions.ResumeLayout(False)
        Me.NtabDownloadMethod.ResumeLayout(False)
        Me.TpgMuticastDownload.ResumeLayout(False)
        Me.TpgMuticastDownload.PerformLayout()
        Me.TlpMulticastDownload.ResumeLayout(False)
        Me.TlpMulticastDownload.PerformLayout()
        Me.TpgLegacyDownload.ResumeLayout(False)
        Me.TpgLegacyDownload.PerformLayout()
        Me.TlpLegacyDownload.ResumeLayout(False)
        Me.TlpLegacyDownload.PerformLayout()
        CType(Me.nudMaxNumbParallelDownload, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbpDevListColumn.ResumeLayout(False)
        Me.tlpDevListColumn.ResumeLayout(False)
        Me.tlpDevListColumn.PerformLayout()
        Me.tbpAdvanced.ResumeLayout(False)
        Me.tlpAdvanced.ResumeLayout(False)
        Me.tlpAdvanced.PerformLayout()
        Me.TlpMaxNumberOfAttempts.ResumeLayout(False)
        Me.TlpMaxNumberOfAttempts.PerformLayout()
        CType(Me.NudMaxNumberOfAttempts, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ErrorProvider, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tlpMain As TableLayoutPanel
    Friend WithEvents tlpBottom As TableLayoutPanel
    Friend WithEvents btnCancel As Button
    Friend WithEvents btnOK As Button
    Friend WithEvents tabMain As TabControl
    Friend WithEvents tbpFilePath As TabPage
    Friend WithEvents tlpFileAndPath As TableLayoutPanel
    Friend WithEvents lblExportFolderPath As Label
    Friend WithEvents txtExportFolderPath As TextBox
    Friend WithEvents LblImportFolderPath As Label
    Friend WithEvents TxtImportFolderPath As TextBox
    Friend WithEvents lblMaxNumbParallelDownload As Label
    Friend WithEvents ErrorProvider As ErrorProvider
    Friend WithEvents FolderBrowserDialog As FolderBrowserDialog
    Friend WithEvents OpenFileDialog As OpenFileDialog
    Friend WithEvents BtnBrowse_ExportFolderPath As Button
    Friend WithEvents btnBrowse_ImportFolderPath As Button
    Friend WithEvents chkDiscoverAfterConnected As CheckBox
    Friend WithEvents nudMaxNumbParallelDownload As NumericUpDown
    Friend WithEvents tbpDevListColumn As TabPage
    Friend WithEvents tlpDevListColumn As TableLayoutPanel
    Friend WithEvents lblActivateAfterTransfer As Label
    Friend WithEvents lblActivateAfterTransferShow As Label
    Friend WithEvents chkActivateAfterTransferShow As CheckBox
    Friend WithEvents lblActivateAfterTransferDefault As Label
    Friend WithEvents chkActivateAfterTransferDefault As CheckBox
    Friend WithEvents lblEnableLogicWhenActivated As Label
    Friend WithEvents lblEnableLogicWhenActivatedShow As Label
    Friend WithEvents chkEnableLogicWhenActivatedShow As CheckBox
    Friend WithEvents lblEnableLogicWhenActivatedDefault As Label
    Friend WithEvents chkEnableLogicWhenActivatedDefault As CheckBox
    Friend WithEvents LblUploadFolderPath As Label
    Friend WithEvents TxtUploadFolderPath As TextBox
    Friend WithEvents BtnBrowse_UploadFolderPath As Button
    Friend WithEvents RabMulticastDownload As RadioButton
    Friend WithEvents RabLegacyDownload As RadioButton
    Friend WithEvents NtabDownloadMethod As clsNoTabControl
    Friend WithEvents TpgLegacyDownload As TabPage
    Friend WithEvents TpgMuticastDownload As TabPage
    Friend WithEvents TlpLegacyDownload As TableLayoutPanel
    Friend WithEvents TlpMulticastDownload As TableLayoutPanel
    Friend WithEvents LblIncludeFirmware As Label
    Friend WithEvents LblTransferPreference As Label
    Friend WithEvents CmbIncludeFirmware As ComboBox
    Friend WithEvents ChkNeverMulticast As CheckBox
    Friend WithEvents tbpAdvanced As TabPage
    Friend WithEvents tlpAdvanced As TableLayoutPanel
    Friend WithEvents lblClearTempFiles As Label
    Friend WithEvents ChkDeleteTmpCafFiles As CheckBox
    Friend WithEvents GrbDownloadOptions As GroupBox
    Friend WithEvents LblDownloadingAttempts As Label
    Friend WithEvents TlpMaxNumberOfAttempts As TableLayoutPanel
    Friend WithEvents LblMaxNumberOfAttempts As Label
    Friend WithEvents NudMaxNumberOfAttempts As NumericUpDown
End Class
