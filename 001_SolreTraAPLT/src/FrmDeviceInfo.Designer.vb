Imports System.Windows.Forms
<System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1001:TypesThatOwnDisposableFieldsShouldBeDisposable")>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmDeviceInfo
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
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.tlpBottom = New System.Windows.Forms.TableLayoutPanel()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.panMain = New System.Windows.Forms.Panel()
        Me.tlpDeviceInformation = New System.Windows.Forms.TableLayoutPanel()
        Me.btnBrowse_CAFFilename = New System.Windows.Forms.Button()
        Me.lblComputerName = New System.Windows.Forms.Label()
        Me.lblSelected = New System.Windows.Forms.Label()
        Me.chkSelected = New System.Windows.Forms.CheckBox()
        Me.lblDHCPEnabled = New System.Windows.Forms.Label()
        Me.lblIPMask = New System.Windows.Forms.Label()
        Me.txtComputerName = New System.Windows.Forms.TextBox()
        Me.txtIPMask = New System.Windows.Forms.TextBox()
        Me.chkDHCPEnabled = New System.Windows.Forms.CheckBox()
        Me.lblDeviceName = New System.Windows.Forms.Label()
        Me.txtDeviceName = New System.Windows.Forms.TextBox()
        Me.lblInstanceNumber = New System.Windows.Forms.Label()
        Me.txtInstanceNumber = New System.Windows.Forms.TextBox()
        Me.lblCAFFilename = New System.Windows.Forms.Label()
        Me.txtCAFFilename = New System.Windows.Forms.TextBox()
        Me.lblJALBERIOStatusDescription = New System.Windows.Forms.Label()
        Me.txtJALBERIOStatusDescription = New System.Windows.Forms.TextBox()
        Me.lblSystemName = New System.Windows.Forms.Label()
        Me.txtSystemName = New System.Windows.Forms.TextBox()
        Me.lblModelName = New System.Windows.Forms.Label()
        Me.txtModelName = New System.Windows.Forms.TextBox()
        Me.lblMACAddress = New System.Windows.Forms.Label()
        Me.txtMACAddress = New System.Windows.Forms.TextBox()
        Me.lblControllerNumber = New System.Windows.Forms.Label()
        Me.txtControllerNumber = New System.Windows.Forms.TextBox()
        Me.lblIPAddress = New System.Windows.Forms.Label()
        Me.txtIPAddress = New System.Windows.Forms.TextBox()
        Me.lblIPRouter = New System.Windows.Forms.Label()
        Me.txtIPRouter = New System.Windows.Forms.TextBox()
        Me.lblBootCodeVersion = New System.Windows.Forms.Label()
        Me.txtBootCodeVersion = New System.Windows.Forms.TextBox()
        Me.lblMainCodeVersion = New System.Windows.Forms.Label()
        Me.txtMainCodeVersion = New System.Windows.Forms.TextBox()
        Me.chkDiscovered = New System.Windows.Forms.CheckBox()
        Me.lblDiscovered = New System.Windows.Forms.Label()
        Me.chkEnableLogicWhenActivated = New System.Windows.Forms.CheckBox()
        Me.chkActivateAfterTransfer = New System.Windows.Forms.CheckBox()
        Me.bgwSetInstanceNumber = New System.ComponentModel.BackgroundWorker()
        Me.bgwGetObjectidentifier = New System.ComponentModel.BackgroundWorker()
        Me.ErrorProvider = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.tlpMain.SuspendLayout()
        Me.tlpBottom.SuspendLayout()
        Me.panMain.SuspendLayout()
        Me.tlpDeviceInformation.SuspendLayout()
        CType(Me.ErrorProvider, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tlpMain
        '
        Me.tlpMain.ColumnCount = 1
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.Controls.Add(Me.lblTitle, 0, 0)
        Me.tlpMain.Controls.Add(Me.tlpBottom, 0, 2)
        Me.tlpMain.Controls.Add(Me.panMain, 0, 1)
        Me.tlpMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMain.Location = New System.Drawing.Point(0, 0)
        Me.tlpMain.Name = "tlpMain"
        Me.tlpMain.RowCount = 3
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.Size = New System.Drawing.Size(546, 553)
        Me.tlpMain.TabIndex = 0
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.BackColor = System.Drawing.Color.Navy
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.White
        Me.lblTitle.Location = New System.Drawing.Point(3, 3)
        Me.lblTitle.Margin = New System.Windows.Forms.Padding(3)
        Me.lblTitle.MinimumSize = New System.Drawing.Size(0, 29)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(540, 29)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "Device Info"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tlpBottom
        '
        Me.tlpBottom.AutoSize = True
        Me.tlpBottom.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpBottom.ColumnCount = 3
        Me.tlpBottom.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpBottom.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpBottom.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpBottom.Controls.Add(Me.btnOK, 1, 0)
        Me.tlpBottom.Controls.Add(Me.btnCancel, 2, 0)
        Me.tlpBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpBottom.Location = New System.Drawing.Point(0, 520)
        Me.tlpBottom.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpBottom.Name = "tlpBottom"
        Me.tlpBottom.RowCount = 1
        Me.tlpBottom.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpBottom.Size = New System.Drawing.Size(546, 33)
        Me.tlpBottom.TabIndex = 2
        '
        'btnOK
        '
        Me.btnOK.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnOK.Location = New System.Drawing.Point(363, 3)
        Me.btnOK.MinimumSize = New System.Drawing.Size(87, 0)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(87, 27)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "&OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.AutoSize = True
        Me.btnCancel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancel.Location = New System.Drawing.Point(456, 3)
        Me.btnCancel.MinimumSize = New System.Drawing.Size(87, 0)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(87, 27)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "&Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'panMain
        '
        Me.panMain.AutoScroll = True
        Me.panMain.Controls.Add(Me.tlpDeviceInformation)
        Me.panMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panMain.Location = New System.Drawing.Point(3, 38)
        Me.panMain.Name = "panMain"
        Me.panMain.Size = New System.Drawing.Size(540, 479)
        Me.panMain.TabIndex = 3
        '
        'tlpDeviceInformation
        '
        Me.tlpDeviceInformation.AutoSize = True
        Me.tlpDeviceInformation.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpDeviceInformation.ColumnCount = 8
        Me.tlpDeviceInformation.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.tlpDeviceInformation.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpDeviceInformation.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 43.9834!))
        Me.tlpDeviceInformation.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpDeviceInformation.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpDeviceInformation.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 56.0166!))
        Me.tlpDeviceInformation.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 35.0!))
        Me.tlpDeviceInformation.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 13.0!))
        Me.tlpDeviceInformation.Controls.Add(Me.btnBrowse_CAFFilename, 6, 9)
        Me.tlpDeviceInformation.Controls.Add(Me.lblComputerName, 1, 2)
        Me.tlpDeviceInformation.Controls.Add(Me.lblSelected, 1, 0)
        Me.tlpDeviceInformation.Controls.Add(Me.chkSelected, 2, 0)
        Me.tlpDeviceInformation.Controls.Add(Me.lblDHCPEnabled, 1, 10)
        Me.tlpDeviceInformation.Controls.Add(Me.lblIPMask, 1, 12)
        Me.tlpDeviceInformation.Controls.Add(Me.txtComputerName, 2, 2)
        Me.tlpDeviceInformation.Controls.Add(Me.txtIPMask, 2, 12)
        Me.tlpDeviceInformation.Controls.Add(Me.chkDHCPEnabled, 2, 10)
        Me.tlpDeviceInformation.Controls.Add(Me.lblDeviceName, 1, 4)
        Me.tlpDeviceInformation.Controls.Add(Me.txtDeviceName, 2, 4)
        Me.tlpDeviceInformation.Controls.Add(Me.lblInstanceNumber, 1, 7)
        Me.tlpDeviceInformation.Controls.Add(Me.txtInstanceNumber, 2, 7)
        Me.tlpDeviceInformation.Controls.Add(Me.lblCAFFilename, 1, 9)
        Me.tlpDeviceInformation.Controls.Add(Me.txtCAFFilename, 2, 9)
        Me.tlpDeviceInformation.Controls.Add(Me.lblJALBERIOStatusDescription, 1, 1)
        Me.tlpDeviceInformation.Controls.Add(Me.txtJALBERIOStatusDescription, 2, 1)
        Me.tlpDeviceInformation.Controls.Add(Me.lblSystemName, 1, 3)
        Me.tlpDeviceInformation.Controls.Add(Me.txtSystemName, 2, 3)
        Me.tlpDeviceInformation.Controls.Add(Me.lblModelName, 1, 5)
        Me.tlpDeviceInformation.Controls.Add(Me.txtModelName, 2, 5)
        Me.tlpDeviceInformation.Controls.Add(Me.lblMACAddress, 1, 8)
        Me.tlpDeviceInformation.Controls.Add(Me.txtMACAddress, 2, 8)
        Me.tlpDeviceInformation.Controls.Add(Me.lblControllerNumber, 1, 6)
        Me.tlpDeviceInformation.Controls.Add(Me.txtControllerNumber, 2, 6)
        Me.tlpDeviceInformation.Controls.Add(Me.lblIPAddress, 1, 11)
        Me.tlpDeviceInformation.Controls.Add(Me.txtIPAddress, 2, 11)
        Me.tlpDeviceInformation.Controls.Add(Me.lblIPRouter, 1, 13)
        Me.tlpDeviceInformation.Controls.Add(Me.txtIPRouter, 2, 13)
        Me.tlpDeviceInformation.Controls.Add(Me.lblBootCodeVersion, 1, 14)
        Me.tlpDeviceInformation.Controls.Add(Me.txtBootCodeVersion, 2, 14)
        Me.tlpDeviceInformation.Controls.Add(Me.lblMainCodeVersion, 1, 15)
        Me.tlpDeviceInformation.Controls.Add(Me.txtMainCodeVersion, 2, 15)
        Me.tlpDeviceInformation.Controls.Add(Me.chkDiscovered, 4, 0)
        Me.tlpDeviceInformation.Controls.Add(Me.lblDiscovered, 3, 0)
        Me.tlpDeviceInformation.Controls.Add(Me.chkEnableLogicWhenActivated, 3, 17)
        Me.tlpDeviceInformation.Controls.Add(Me.chkActivateAfterTransfer, 1, 17)
        Me.tlpDeviceInformation.Dock = System.Windows.Forms.DockStyle.Top
        Me.tlpDeviceInformation.Location = New System.Drawing.Point(0, 0)
        Me.tlpDeviceInformation.Name = "tlpDeviceInformation"
        Me.tlpDeviceInformation.RowCount = 18
        Me.tlpDeviceInformation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpDeviceInformation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpDeviceInformation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpDeviceInformation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpDeviceInformation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpDeviceInformation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpDeviceInformation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpDeviceInformation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpDeviceInformation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpDeviceInformation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpDeviceInformation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpDeviceInformation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpDeviceInformation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpDeviceInformation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpDeviceInformation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpDeviceInformation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpDeviceInformation.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.tlpDeviceInformation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpDeviceInformation.Size = New System.Drawing.Size(540, 467)
        Me.tlpDeviceInformation.TabIndex = 1
        '
        'btnBrowse_CAFFilename
        '
        Me.btnBrowse_CAFFilename.AutoEllipsis = True
        Me.btnBrowse_CAFFilename.BackColor = System.Drawing.SystemColors.ControlLight
        Me.btnBrowse_CAFFilename.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnBrowse_CAFFilename.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnBrowse_CAFFilename.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBrowse_CAFFilename.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBrowse_CAFFilename.Location = New System.Drawing.Point(493, 246)
        Me.btnBrowse_CAFFilename.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnBrowse_CAFFilename.Name = "btnBrowse_CAFFilename"
        Me.btnBrowse_CAFFilename.Size = New System.Drawing.Size(31, 21)
        Me.btnBrowse_CAFFilename.TabIndex = 57
        Me.btnBrowse_CAFFilename.Text = "..."
        Me.btnBrowse_CAFFilename.UseVisualStyleBackColor = False
        '
        'lblComputerName
        '
        Me.lblComputerName.AutoSize = True
        Me.lblComputerName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblComputerName.Location = New System.Drawing.Point(13, 57)
        Me.lblComputerName.Margin = New System.Windows.Forms.Padding(3)
        Me.lblComputerName.Name = "lblComputerName"
        Me.lblComputerName.Size = New System.Drawing.Size(140, 21)
        Me.lblComputerName.TabIndex = 0
        Me.lblComputerName.Text = "Computer Name"
        Me.lblComputerName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblSelected
        '
        Me.lblSelected.AutoSize = True
        Me.lblSelected.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblSelected.Location = New System.Drawing.Point(13, 3)
        Me.lblSelected.Margin = New System.Windows.Forms.Padding(3)
        Me.lblSelected.MinimumSize = New System.Drawing.Size(140, 0)
        Me.lblSelected.Name = "lblSelected"
        Me.lblSelected.Size = New System.Drawing.Size(140, 21)
        Me.lblSelected.TabIndex = 19
        Me.lblSelected.Text = "Selected"
        Me.lblSelected.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkSelected
        '
        Me.chkSelected.AutoSize = True
        Me.chkSelected.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkSelected.Location = New System.Drawing.Point(159, 3)
        Me.chkSelected.MinimumSize = New System.Drawing.Size(0, 21)
        Me.chkSelected.Name = "chkSelected"
        Me.chkSelected.Size = New System.Drawing.Size(99, 21)
        Me.chkSelected.TabIndex = 20
        Me.chkSelected.UseVisualStyleBackColor = True
        '
        'lblDHCPEnabled
        '
        Me.lblDHCPEnabled.AutoSize = True
        Me.lblDHCPEnabled.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDHCPEnabled.Location = New System.Drawing.Point(13, 273)
        Me.lblDHCPEnabled.Margin = New System.Windows.Forms.Padding(3)
        Me.lblDHCPEnabled.Name = "lblDHCPEnabled"
        Me.lblDHCPEnabled.Size = New System.Drawing.Size(140, 21)
        Me.lblDHCPEnabled.TabIndex = 6
        Me.lblDHCPEnabled.Text = "DHCP Enabled"
        Me.lblDHCPEnabled.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblIPMask
        '
        Me.lblIPMask.AutoSize = True
        Me.lblIPMask.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblIPMask.Location = New System.Drawing.Point(13, 327)
        Me.lblIPMask.Margin = New System.Windows.Forms.Padding(3)
        Me.lblIPMask.Name = "lblIPMask"
        Me.lblIPMask.Size = New System.Drawing.Size(140, 21)
        Me.lblIPMask.TabIndex = 41
        Me.lblIPMask.Text = "IP Mask"
        Me.lblIPMask.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtComputerName
        '
        Me.txtComputerName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tlpDeviceInformation.SetColumnSpan(Me.txtComputerName, 3)
        Me.txtComputerName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtComputerName.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtComputerName.Location = New System.Drawing.Point(159, 57)
        Me.txtComputerName.MaxLength = 63
        Me.txtComputerName.Name = "txtComputerName"
        Me.txtComputerName.Size = New System.Drawing.Size(194, 21)
        Me.txtComputerName.TabIndex = 55
        '
        'txtIPMask
        '
        Me.txtIPMask.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tlpDeviceInformation.SetColumnSpan(Me.txtIPMask, 3)
        Me.txtIPMask.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtIPMask.Location = New System.Drawing.Point(159, 327)
        Me.txtIPMask.MaxLength = 15
        Me.txtIPMask.Name = "txtIPMask"
        Me.txtIPMask.Size = New System.Drawing.Size(194, 21)
        Me.txtIPMask.TabIndex = 61
        '
        'chkDHCPEnabled
        '
        Me.chkDHCPEnabled.AutoSize = True
        Me.chkDHCPEnabled.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkDHCPEnabled.Location = New System.Drawing.Point(159, 273)
        Me.chkDHCPEnabled.MinimumSize = New System.Drawing.Size(0, 21)
        Me.chkDHCPEnabled.Name = "chkDHCPEnabled"
        Me.chkDHCPEnabled.Size = New System.Drawing.Size(99, 21)
        Me.chkDHCPEnabled.TabIndex = 65
        Me.chkDHCPEnabled.UseVisualStyleBackColor = True
        '
        'lblDeviceName
        '
        Me.lblDeviceName.AutoSize = True
        Me.lblDeviceName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDeviceName.Location = New System.Drawing.Point(13, 111)
        Me.lblDeviceName.Margin = New System.Windows.Forms.Padding(3)
        Me.lblDeviceName.Name = "lblDeviceName"
        Me.lblDeviceName.Size = New System.Drawing.Size(140, 21)
        Me.lblDeviceName.TabIndex = 24
        Me.lblDeviceName.Text = "Device Name"
        Me.lblDeviceName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDeviceName
        '
        Me.txtDeviceName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tlpDeviceInformation.SetColumnSpan(Me.txtDeviceName, 3)
        Me.txtDeviceName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtDeviceName.Location = New System.Drawing.Point(159, 111)
        Me.txtDeviceName.MaxLength = 50
        Me.txtDeviceName.Name = "txtDeviceName"
        Me.txtDeviceName.Size = New System.Drawing.Size(194, 21)
        Me.txtDeviceName.TabIndex = 35
        '
        'lblInstanceNumber
        '
        Me.lblInstanceNumber.AutoSize = True
        Me.lblInstanceNumber.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblInstanceNumber.Location = New System.Drawing.Point(13, 192)
        Me.lblInstanceNumber.Margin = New System.Windows.Forms.Padding(3)
        Me.lblInstanceNumber.Name = "lblInstanceNumber"
        Me.lblInstanceNumber.Size = New System.Drawing.Size(140, 21)
        Me.lblInstanceNumber.TabIndex = 3
        Me.lblInstanceNumber.Text = "Instance Number"
        Me.lblInstanceNumber.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtInstanceNumber
        '
        Me.txtInstanceNumber.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tlpDeviceInformation.SetColumnSpan(Me.txtInstanceNumber, 3)
        Me.txtInstanceNumber.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtInstanceNumber.Location = New System.Drawing.Point(159, 192)
        Me.txtInstanceNumber.MaxLength = 19
        Me.txtInstanceNumber.Name = "txtInstanceNumber"
        Me.txtInstanceNumber.Size = New System.Drawing.Size(194, 21)
        Me.txtInstanceNumber.TabIndex = 59
        '
        'lblCAFFilename
        '
        Me.lblCAFFilename.AutoSize = True
        Me.lblCAFFilename.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblCAFFilename.Location = New System.Drawing.Point(13, 246)
        Me.lblCAFFilename.Margin = New System.Windows.Forms.Padding(3)
        Me.lblCAFFilename.Name = "lblCAFFilename"
        Me.lblCAFFilename.Size = New System.Drawing.Size(140, 21)
        Me.lblCAFFilename.TabIndex = 66
        Me.lblCAFFilename.Text = "Resource File"
        Me.lblCAFFilename.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCAFFilename
        '
        Me.txtCAFFilename.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tlpDeviceInformation.SetColumnSpan(Me.txtCAFFilename, 4)
        Me.txtCAFFilename.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtCAFFilename.Location = New System.Drawing.Point(159, 246)
        Me.txtCAFFilename.MaxLength = 255
        Me.txtCAFFilename.Name = "txtCAFFilename"
        Me.txtCAFFilename.Size = New System.Drawing.Size(329, 21)
        Me.txtCAFFilename.TabIndex = 67
        '
        'lblJALBERIOStatusDescription
        '
        Me.lblJALBERIOStatusDescription.AutoSize = True
        Me.lblJALBERIOStatusDescription.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblJALBERIOStatusDescription.Location = New System.Drawing.Point(13, 30)
        Me.lblJALBERIOStatusDescription.Margin = New System.Windows.Forms.Padding(3)
        Me.lblJALBERIOStatusDescription.Name = "lblJALBERIOStatusDescription"
        Me.lblJALBERIOStatusDescription.Size = New System.Drawing.Size(140, 21)
        Me.lblJALBERIOStatusDescription.TabIndex = 51
        Me.lblJALBERIOStatusDescription.Text = "Status"
        Me.lblJALBERIOStatusDescription.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtJALBERIOStatusDescription
        '
        Me.txtJALBERIOStatusDescription.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tlpDeviceInformation.SetColumnSpan(Me.txtJALBERIOStatusDescription, 3)
        Me.txtJALBERIOStatusDescription.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtJALBERIOStatusDescription.Location = New System.Drawing.Point(159, 30)
        Me.txtJALBERIOStatusDescription.Name = "txtJALBERIOStatusDescription"
        Me.txtJALBERIOStatusDescription.ReadOnly = True
        Me.txtJALBERIOStatusDescription.Size = New System.Drawing.Size(194, 21)
        Me.txtJALBERIOStatusDescription.TabIndex = 52
        '
        'lblSystemName
        '
        Me.lblSystemName.AutoSize = True
        Me.lblSystemName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblSystemName.Location = New System.Drawing.Point(13, 84)
        Me.lblSystemName.Margin = New System.Windows.Forms.Padding(3)
        Me.lblSystemName.Name = "lblSystemName"
        Me.lblSystemName.Size = New System.Drawing.Size(140, 21)
        Me.lblSystemName.TabIndex = 49
        Me.lblSystemName.Text = "System Name"
        Me.lblSystemName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtSystemName
        '
        Me.txtSystemName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tlpDeviceInformation.SetColumnSpan(Me.txtSystemName, 3)
        Me.txtSystemName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtSystemName.Location = New System.Drawing.Point(159, 84)
        Me.txtSystemName.MaxLength = 50
        Me.txtSystemName.Name = "txtSystemName"
        Me.txtSystemName.Size = New System.Drawing.Size(194, 21)
        Me.txtSystemName.TabIndex = 50
        '
        'lblModelName
        '
        Me.lblModelName.AutoSize = True
        Me.lblModelName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblModelName.Location = New System.Drawing.Point(13, 138)
        Me.lblModelName.Margin = New System.Windows.Forms.Padding(3)
        Me.lblModelName.Name = "lblModelName"
        Me.lblModelName.Size = New System.Drawing.Size(140, 21)
        Me.lblModelName.TabIndex = 26
        Me.lblModelName.Text = "Model Name"
        Me.lblModelName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtModelName
        '
        Me.txtModelName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tlpDeviceInformation.SetColumnSpan(Me.txtModelName, 3)
        Me.txtModelName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtModelName.Location = New System.Drawing.Point(159, 138)
        Me.txtModelName.Name = "txtModelName"
        Me.txtModelName.ReadOnly = True
        Me.txtModelName.Size = New System.Drawing.Size(194, 21)
        Me.txtModelName.TabIndex = 27
        '
        'lblMACAddress
        '
        Me.lblMACAddress.AutoSize = True
        Me.lblMACAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMACAddress.Location = New System.Drawing.Point(13, 219)
        Me.lblMACAddress.Margin = New System.Windows.Forms.Padding(3)
        Me.lblMACAddress.Name = "lblMACAddress"
        Me.lblMACAddress.Size = New System.Drawing.Size(140, 21)
        Me.lblMACAddress.TabIndex = 28
        Me.lblMACAddress.Text = "Device Address"
        Me.lblMACAddress.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMACAddress
        '
        Me.txtMACAddress.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tlpDeviceInformation.SetColumnSpan(Me.txtMACAddress, 3)
        Me.txtMACAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtMACAddress.Location = New System.Drawing.Point(159, 219)
        Me.txtMACAddress.MaxLength = 3
        Me.txtMACAddress.Name = "txtMACAddress"
        Me.txtMACAddress.Size = New System.Drawing.Size(194, 21)
        Me.txtMACAddress.TabIndex = 63
        '
        'lblControllerNumber
        '
        Me.lblControllerNumber.AutoSize = True
        Me.lblControllerNumber.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblControllerNumber.Location = New System.Drawing.Point(13, 165)
        Me.lblControllerNumber.Margin = New System.Windows.Forms.Padding(3)
        Me.lblControllerNumber.Name = "lblControllerNumber"
        Me.lblControllerNumber.Size = New System.Drawing.Size(140, 21)
        Me.lblControllerNumber.TabIndex = 33
        Me.lblControllerNumber.Text = "Controller Number"
        Me.lblControllerNumber.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtControllerNumber
        '
        Me.txtControllerNumber.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tlpDeviceInformation.SetColumnSpan(Me.txtControllerNumber, 3)
        Me.txtControllerNumber.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtControllerNumber.Location = New System.Drawing.Point(159, 165)
        Me.txtControllerNumber.MaxLength = 10
        Me.txtControllerNumber.Name = "txtControllerNumber"
        Me.txtControllerNumber.ReadOnly = True
        Me.txtControllerNumber.Size = New System.Drawing.Size(194, 21)
        Me.txtControllerNumber.TabIndex = 34
        '
        'lblIPAddress
        '
        Me.lblIPAddress.AutoSize = True
        Me.lblIPAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblIPAddress.Location = New System.Drawing.Point(13, 300)
        Me.lblIPAddress.Margin = New System.Windows.Forms.Padding(3)
        Me.lblIPAddress.Name = "lblIPAddress"
        Me.lblIPAddress.Size = New System.Drawing.Size(140, 21)
        Me.lblIPAddress.TabIndex = 39
        Me.lblIPAddress.Text = "IP Address"
        Me.lblIPAddress.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtIPAddress
        '
        Me.txtIPAddress.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tlpDeviceInformation.SetColumnSpan(Me.txtIPAddress, 3)
        Me.txtIPAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtIPAddress.Location = New System.Drawing.Point(159, 300)
        Me.txtIPAddress.MaxLength = 15
        Me.txtIPAddress.Name = "txtIPAddress"
        Me.txtIPAddress.Size = New System.Drawing.Size(194, 21)
        Me.txtIPAddress.TabIndex = 60
        '
        'lblIPRouter
        '
        Me.lblIPRouter.AutoSize = True
        Me.lblIPRouter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblIPRouter.Location = New System.Drawing.Point(13, 354)
        Me.lblIPRouter.Margin = New System.Windows.Forms.Padding(3)
        Me.lblIPRouter.Name = "lblIPRouter"
        Me.lblIPRouter.Size = New System.Drawing.Size(140, 21)
        Me.lblIPRouter.TabIndex = 43
        Me.lblIPRouter.Text = "IP Router Address"
        Me.lblIPRouter.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtIPRouter
        '
        Me.txtIPRouter.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tlpDeviceInformation.SetColumnSpan(Me.txtIPRouter, 3)
        Me.txtIPRouter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtIPRouter.Location = New System.Drawing.Point(159, 354)
        Me.txtIPRouter.MaxLength = 15
        Me.txtIPRouter.Name = "txtIPRouter"
        Me.txtIPRouter.Size = New System.Drawing.Size(194, 21)
        Me.txtIPRouter.TabIndex = 62
        '
        'lblBootCodeVersion
        '
        Me.lblBootCodeVersion.AutoSize = True
        Me.lblBootCodeVersion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblBootCodeVersion.Location = New System.Drawing.Point(13, 381)
        Me.lblBootCodeVersion.Margin = New System.Windows.Forms.Padding(3)
        Me.lblBootCodeVersion.Name = "lblBootCodeVersion"
        Me.lblBootCodeVersion.Size = New System.Drawing.Size(140, 21)
        Me.lblBootCodeVersion.TabIndex = 45
        Me.lblBootCodeVersion.Text = "Boot Code Version"
        Me.lblBootCodeVersion.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtBootCodeVersion
        '
        Me.txtBootCodeVersion.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tlpDeviceInformation.SetColumnSpan(Me.txtBootCodeVersion, 3)
        Me.txtBootCodeVersion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtBootCodeVersion.Location = New System.Drawing.Point(159, 381)
        Me.txtBootCodeVersion.Name = "txtBootCodeVersion"
        Me.txtBootCodeVersion.ReadOnly = True
        Me.txtBootCodeVersion.Size = New System.Drawing.Size(194, 21)
        Me.txtBootCodeVersion.TabIndex = 46
        '
        'lblMainCodeVersion
        '
        Me.lblMainCodeVersion.AutoSize = True
        Me.lblMainCodeVersion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMainCodeVersion.Location = New System.Drawing.Point(13, 408)
        Me.lblMainCodeVersion.Margin = New System.Windows.Forms.Padding(3)
        Me.lblMainCodeVersion.Name = "lblMainCodeVersion"
        Me.lblMainCodeVersion.Size = New System.Drawing.Size(140, 21)
        Me.lblMainCodeVersion.TabIndex = 47
        Me.lblMainCodeVersion.Text = "Main Code Version"
        Me.lblMainCodeVersion.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMainCodeVersion
        '
        Me.txtMainCodeVersion.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tlpDeviceInformation.SetColumnSpan(Me.txtMainCodeVersion, 3)
        Me.txtMainCodeVersion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtMainCodeVersion.Location = New System.Drawing.Point(159, 408)
        Me.txtMainCodeVersion.Name = "txtMainCodeVersion"
        Me.txtMainCodeVersion.ReadOnly = True
        Me.txtMainCodeVersion.Size = New System.Drawing.Size(194, 21)
        Me.txtMainCodeVersion.TabIndex = 48
        '
        'chkDiscovered
        '
        Me.chkDiscovered.AutoSize = True
        Me.chkDiscovered.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkDiscovered.Enabled = False
        Me.chkDiscovered.Location = New System.Drawing.Point(338, 3)
        Me.chkDiscovered.MinimumSize = New System.Drawing.Size(0, 21)
        Me.chkDiscovered.Name = "chkDiscovered"
        Me.chkDiscovered.Size = New System.Drawing.Size(15, 21)
        Me.chkDiscovered.TabIndex = 22
        Me.chkDiscovered.UseVisualStyleBackColor = True
        '
        'lblDiscovered
        '
        Me.lblDiscovered.AutoSize = True
        Me.lblDiscovered.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDiscovered.Location = New System.Drawing.Point(264, 3)
        Me.lblDiscovered.Margin = New System.Windows.Forms.Padding(3)
        Me.lblDiscovered.Name = "lblDiscovered"
        Me.lblDiscovered.Size = New System.Drawing.Size(68, 21)
        Me.lblDiscovered.TabIndex = 21
        Me.lblDiscovered.Text = "Discovered"
        Me.lblDiscovered.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkEnableLogicWhenActivated
        '
        Me.chkEnableLogicWhenActivated.AutoSize = True
        Me.tlpDeviceInformation.SetColumnSpan(Me.chkEnableLogicWhenActivated, 3)
        Me.chkEnableLogicWhenActivated.Location = New System.Drawing.Point(264, 445)
        Me.chkEnableLogicWhenActivated.Name = "chkEnableLogicWhenActivated"
        Me.chkEnableLogicWhenActivated.Size = New System.Drawing.Size(184, 19)
        Me.chkEnableLogicWhenActivated.TabIndex = 54
        Me.chkEnableLogicWhenActivated.Text = "Enable Logic When Activated"
        Me.chkEnableLogicWhenActivated.UseVisualStyleBackColor = True
        '
        'chkActivateAfterTransfer
        '
        Me.chkActivateAfterTransfer.AutoSize = True
        Me.tlpDeviceInformation.SetColumnSpan(Me.chkActivateAfterTransfer, 2)
        Me.chkActivateAfterTransfer.Dock = System.Windows.Forms.DockStyle.Right
        Me.chkActivateAfterTransfer.Location = New System.Drawing.Point(116, 445)
        Me.chkActivateAfterTransfer.Name = "chkActivateAfterTransfer"
        Me.chkActivateAfterTransfer.Size = New System.Drawing.Size(142, 19)
        Me.chkActivateAfterTransfer.TabIndex = 53
        Me.chkActivateAfterTransfer.Text = "Activate After Transfer"
        Me.chkActivateAfterTransfer.UseVisualStyleBackColor = True
        '
        'bgwSetInstanceNumber
        '
        Me.bgwSetInstanceNumber.WorkerSupportsCancellation = True
        '
        'bgwGetObjectidentifier
        '
        Me.bgwGetObjectidentifier.WorkerSupportsCancellation = True
        '
        'ErrorProvider
        '
        Me.ErrorProvider.ContainerControl = Me
        '
        'OpenFileDialog
        '
        Me.OpenFileDialog.FileName = "OpenFileDialog1"
        '
        'FrmDeviceInfo
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(546, 553)
        Me.Controls.Add(Me.tlpMain)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmDeviceInfo"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "APLT - Device Info"
        Me.tlpMain.ResumeLayout(False)
        Me.tlpMain.PerformLayout()
        Me.tlpBottom.ResumeLayout(False)
        Me.tlpBottom.PerformLayout()
        Me.panMain.ResumeLayout(False)
        Me.panMain.PerformLayout()
        Me.tlpDeviceInformation.ResumeLayout(False)
        Me.tlpDeviceInformation.PerformLayout()
        CType(Me.ErrorProvider, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents tlpMain As TableLayoutPanel
    Friend WithEvents lblTitle As Label
    Friend WithEvents tlpDeviceInformation As TableLayoutPanel
    Friend WithEvents lblComputerName As Label
    Friend WithEvents lblInstanceNumber As Label
    Friend WithEvents lblDHCPEnabled As Label
    Friend WithEvents bgwSetInstanceNumber As System.ComponentModel.BackgroundWorker
    Friend WithEvents bgwGetObjectidentifier As System.ComponentModel.BackgroundWorker
    Friend WithEvents lblSelected As Label
    Friend WithEvents chkSelected As CheckBox
    Friend WithEvents lblDiscovered As Label
    Friend WithEvents chkDiscovered As CheckBox
    Friend WithEvents lblDeviceName As Label
    Friend WithEvents lblModelName As Label
    Friend WithEvents txtModelName As TextBox
    Friend WithEvents lblMACAddress As Label
    Friend WithEvents lblControllerNumber As Label
    Friend WithEvents txtControllerNumber As TextBox
    Friend WithEvents txtDeviceName As TextBox
    Friend WithEvents lblIPAddress As Label
    Friend WithEvents lblIPMask As Label
    Friend WithEvents lblIPRouter As Label
    Friend WithEvents lblBootCodeVersion As Label
    Friend WithEvents txtBootCodeVersion As TextBox
    Friend WithEvents lblMainCodeVersion As Label
    Friend WithEvents txtMainCodeVersion As TextBox
    Friend WithEvents lblSystemName As Label
    Friend WithEvents txtSystemName As TextBox
    Friend WithEvents lblJALBERIOStatusDescription As Label
    Friend WithEvents txtJALBERIOStatusDescription As TextBox
    Friend WithEvents chkActivateAfterTransfer As CheckBox
    Friend WithEvents chkEnableLogicWhenActivated As CheckBox
    Friend WithEvents tlpBottom As TableLayoutPanel
    Friend WithEvents panMain As Panel
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
    Friend WithEvents txtComputerName As TextBox
    Friend WithEvents txtInstanceNumber As TextBox
    Friend WithEvents txtIPAddress As TextBox
    Friend WithEvents txtIPMask As TextBox
    Friend WithEvents txtIPRouter As TextBox
    Friend WithEvents txtMACAddress As TextBox
    Friend WithEvents chkDHCPEnabled As CheckBox
    Friend WithEvents lblCAFFilename As Label
    Friend WithEvents txtCAFFilename As TextBox
    Friend WithEvents btnBrowse_CAFFilename As Button
    Friend WithEvents ErrorProvider As ErrorProvider
    Friend WithEvents OpenFileDialog As OpenFileDialog
End Class
