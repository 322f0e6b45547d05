' Shows one controller's settings in a modal dialog, lets the user edit them, and writes them back
' when OK is pressed. The caller passes the shared device table to the constructor and sets
' ControllerInfo, ComunicationBusType and ToolMode before the form loads. On Load, InitForm uses
' the bus type and tool mode to decide which controls are visible and editable, then copies
' ControllerInfo into the controls and remembers its original controller and instance numbers. On
' OK, ValidateValuesFromUI checks every field, marking bad ones in yellow through the
' ErrorProvider and checking the two numbers for uniqueness against the device table. Only when it
' returns 0 does GetValuesFromUI copy the controls back into ControllerInfo and the dialog close
' with OK.
Imports System.ComponentModel
Imports System.Linq.Expressions
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Partial Public Class FrmDeviceInfo
    Const DICT_CONTEXT As String = "frmDeviceInfo"

    'MAIN VARIABLES
    ''' <summary>
    ''' Da qui arrivano le informazioni sui devices
    ''' </summary>
    Dim _dtDeviceList As Utils_DS.DeviceListDataTable = Nothing
    ''' <summary>
    ''' Controller number as it was when the form was filled. A number left unchanged skips the
    ''' uniqueness check, so the device never collides with its own row. If ControllerInfo was
    ''' Nothing this stays 0, and entering 0 is then treated as unchanged.
    ''' </summary>
    Dim _orig_ControllerNumber As UInteger = 0UI
    ''' <summary>
    ''' Instance number as it was when the form was filled, used the same way as
    ''' _orig_ControllerNumber for the instance uniqueness check.
    ''' </summary>
    Dim _orig_InstanceNumber As ULong = 0UL

    ''' <summary>
    ''' Keeps the table reference for later validation. Tab order is set after InitializeComponent
    ''' because the controls do not exist before that call. Any exception is passed to ErrHnd with
    ''' the class and method names instead of being thrown to the caller.
    ''' </summary>
    Friend Sub New(ByRef dtDeviceList As Utils_DS.DeviceListDataTable)

        ' This call is required by the designer.
        Try
            InitializeComponent()

            ''Set the initial values for this form using the passed parameters
            _dtDeviceList = dtDeviceList

            SetControlTabIndex()

            ' Add any initialization after the InitializeComponent() call.

        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod.ReflectedType.FullName, MethodBase.GetCurrentMethod.Name, ex.Message, False)

        End Try

    End Sub

#Region "Form Handlers"

    ''' <summary>
    ''' Initialize the form in status ready
    ''' </summary>
    Private Sub InitForm()
        Try
            ' The order matters. Visibility and enablement are set first, and the values are
            ' rendered last. Rendering sets chkDHCPEnabled.Checked, and when that changes the
            ' checkbox state, ChkDHCPEnabled_CheckedChanged runs and has the final say on whether
            ' the three IP boxes are enabled.
            InitControls(Me.ComunicationBusType, Me.ToolMode)
            EnableInputControls(Me.ToolMode)
            RenderControllerInfo(ControllerInfo)
        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod.ReflectedType.FullName, MethodBase.GetCurrentMethod.Name, ex.Message, False)

        End Try
    End Sub

    ''' <summary>
    ''' Add TabIndexes for controls gracefully
    ''' </summary>
    Private Sub SetControlTabIndex()
        Try
            ' Numbers the controls 1, 2, 3 ... in top-to-bottom form order, with OK and Cancel
            ' last. To add a control to the tab sequence, insert an increment-and-assign pair at
            ' its position. The indexes that follow it shift automatically.
            Dim tabIndex As Integer = 0

            tabIndex += 1
            chkSelected.TabIndex = tabIndex
            tabIndex += 1
            chkDiscovered.TabIndex = tabIndex
            tabIndex += 1
            txtJALBERIOStatusDescription.TabIndex = tabIndex
            tabIndex += 1
            txtComputerName.TabIndex = tabIndex
            tabIndex += 1
            txtSystemName.TabIndex = tabIndex
            tabIndex += 1
            txtDeviceName.TabIndex = tabIndex
            tabIndex += 1
            txtModelName.TabIndex = tabIndex
            tabIndex += 1
            txtControllerNumber.TabIndex = tabIndex
            tabIndex += 1
            txtInstanceNumber.TabIndex = tabIndex
            tabIndex += 1
            txtMACAddress.TabIndex = tabIndex
            tabIndex += 1
            txtCAFFilename.TabIndex = tabIndex
            tabIndex += 1
            btnBrowse_CAFFilename.TabIndex = tabIndex
            tabIndex += 1
            chkDHCPEnabled.TabIndex = tabIndex
            tabIndex += 1
            txtIPAddress.TabIndex = tabIndex
            tabIndex += 1
            txtIPMask.TabIndex = tabIndex
            tabIndex += 1
            txtIPRouter.TabIndex = tabIndex
            tabIndex += 1
            txtBootCodeVersion.TabIndex = tabIndex
            tabIndex += 1
            txtMainCodeVersion.TabIndex = tabIndex
            tabIndex += 1
            chkActivateAfterTransfer.TabIndex = tabIndex
            tabIndex += 1
            chkEnableLogicWhenActivated.TabIndex = tabIndex

            tabIndex += 1
            btnOK.TabIndex = tabIndex
            tabIndex += 1
            btnCancel.TabIndex = tabIndex

        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod.ReflectedType.FullName, MethodBase.GetCurrentMethod.Name, ex.Message, False)

        End Try
    End Sub

#End Region

#Region "Functions & Subs"

    ''' <summary>
    ''' Set by the caller before the form loads. It is rendered into the controls on Load and
    ''' written back on a successful OK.
    ''' </summary>
    Public Property ControllerInfo() As ClsControllerInfo = Nothing

    ''' <summary>
    ''' Together with ToolMode, decides which controls InitControls shows. The default is BACnet_IP.
    ''' </summary>
    Friend Property ComunicationBusType() As EnuComunicationBusType = EnuComunicationBusType.BACnet_IP

    ''' <summary>
    ''' Decides which controls are visible and editable. It also decides whether the CAF file must
    ''' already exist, both in validation and in the file dialog.
    ''' </summary>
    Friend Property ToolMode() As EnuToolMode = EnuToolMode.TransferToDevice


    ''' <summary>
    ''' Copies every ControllerInfo field into its control. Nothing happens when the argument is
    ''' Nothing, so the designer defaults and the zero originals stay in place.
    ''' </summary>
    Private Sub RenderControllerInfo(ByRef controllerInfo As ClsControllerInfo)
        Try
            If Not controllerInfo Is Nothing Then
                With controllerInfo
                    chkSelected.Checked = .Selected
                    chkDiscovered.Checked = .Discovered
                    ' Shows the status description, followed by two spaces and the raw status
                    ' value in parentheses.
                    txtJALBERIOStatusDescription.Text = .JALBERIOSystemStatusDescription & "  (" & .JALBERIOSystemStatus.ToString & ")"
                    txtComputerName.Text = .ComputerName
                    txtSystemName.Text = .SystemName
                    txtDeviceName.Text = .DeviceName
                    txtModelName.Text = .ModelName
                    txtControllerNumber.Text = .ControllerNumber.ToString
                    txtInstanceNumber.Text = .InstanceNumber.ToString
                    txtMACAddress.Text = .MacAddress.ToString
                    txtCAFFilename.Text = .CAFFilename
                    chkDHCPEnabled.Checked = .DHCPEnabled
                    txtIPAddress.Text = .IPAddress
                    txtIPMask.Text = .IPMask
                    txtIPRouter.Text = .IPRouter
                    txtBootCodeVersion.Text = .BootCodeVersion
                    txtMainCodeVersion.Text = .FirmwareVersion
                    chkActivateAfterTransfer.Checked = .ActivateAfterTransfer
                    chkEnableLogicWhenActivated.Checked = .EnableLogicWhenActivated

                    ' The originals are captured here, at render time. Later edits to the text
                    ' boxes are compared against these values, not against the device table.
                    _orig_ControllerNumber = .ControllerNumber
                    _orig_InstanceNumber = .InstanceNumber
                End With
            End If

        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod.ReflectedType.FullName, MethodBase.GetCurrentMethod.Name, ex.Message, False)

        End Try
    End Sub

    ''' <summary>
    ''' Validates all input fields in turn and does not stop at the first failure, so every bad
    ''' field gets its own ErrorProvider message in one pass. res holds the current field's result.
    ''' Any negative res is copied into ret, and a later passing field never resets ret. For
    ''' example, a duplicate controller number gives -1, and ret is still -1 after the instance, MAC
    ''' and CAF checks pass. The method returns 0 only when no field failed, and -999 if an
    ''' exception occurred.
    ''' </summary>
    Private Function ValidateValuesFromUI() As Integer
        Dim ret As Integer = 0

        Try
            Dim res As Integer = 0

            '- ControllerNumber
            res = ValidateBlankTextBox(txtControllerNumber, ErrorProvider)
            If res = 0 Then
                ' The controller number may range from 0 to 65535. The uniqueness check below runs
                ' only after the text has passed the blank and numeric checks.
                res = ValidateNumericTextBox(txtControllerNumber, ErrorProvider, GetType(UInteger).Name, 0UI, 65535UI)
                If res = 0 Then
                    ' Instance number and MAC are read here only to pass to
                    ' FindByControllerNumber. Their own validation follows further down.
                    Dim controllerNumber As UInteger = GetUInt(txtControllerNumber.Text, 0UI, 0UI)
                    Dim instanceNumber As ULong = GetULng(txtInstanceNumber.Text, 0UL, 0UL)
                    Dim macaddress As Byte = GetByte(txtMACAddress.Text, CByte(0), CByte(0))

                    ' Only a changed controller number is looked up in the device table. A match
                    ' marks the box yellow and fails. No match clears any earlier mark.
                    If Not _orig_ControllerNumber = controllerNumber Then
                        If Not FindByControllerNumber(_dtDeviceList, controllerNumber, instanceNumber, macaddress) Is Nothing Then
                            ErrorProvider.SetError(txtControllerNumber, "This value MUST BE UNIQUE!")
                            txtControllerNumber.BackColor = Color.Yellow
                            res = -1
                        Else
                            ErrorProvider.SetError(txtControllerNumber, "")
                            txtControllerNumber.BackColor = System.Drawing.SystemColors.Window
                            res = 0
                        End If
                    End If

                End If
            End If
            If (res < 0) Then
                ret = res
            End If

            '- InstanceNumber
            res = ValidateBlankTextBox(txtInstanceNumber, ErrorProvider)
            If res = 0 Then
                ' The instance number must lie within the bounds 0 and 4194303 passed here.
                res = ValidateNumericTextBox(txtInstanceNumber, ErrorProvider, GetType(ULong).Name, 0UL, 4194303UL)
                If res = 0 Then
                    ' Parse is safe here because ValidateNumericTextBox has already accepted the
                    ' text as a ULong within range.
                    Dim instanceNumber As ULong = ULong.Parse(txtInstanceNumber.Text)

                    If Not _orig_InstanceNumber = instanceNumber Then
                        ' DataTable.Select with a filter string returns the matching rows.
                        ' Counting them gives the number of devices that already use the typed
                        ' instance number.
                        Dim existingDevCnt As Integer = _dtDeviceList.Select("InstanceNumber =" & instanceNumber.ToString).Count
                        ' Any matching row is reported as a duplicate.
                        If (existingDevCnt > 0) Then 'zero perchè nella _dtDeviceList il dispositivo stesso ha ancora il valore originale e non viene contato
                            ErrorProvider.SetError(txtInstanceNumber, "This value MUST BE UNIQUE!")
                            txtInstanceNumber.BackColor = Color.Yellow
                            res = -1
                        Else
                            ErrorProvider.SetError(txtInstanceNumber, "")
                            txtInstanceNumber.BackColor = System.Drawing.SystemColors.Window
                            res = 0
                        End If
                    End If

                End If
            End If
            If (res < 0) Then
                ret = res
            End If

            '- MacAddress
            res = ValidateBlankTextBox(txtMACAddress, ErrorProvider)
            If res = 0 Then
                ' The MAC value must be a byte between 4 and Byte.MaxValue (255).
                res = ValidateNumericTextBox(txtMACAddress, ErrorProvider, GetType(Byte).Name, CByte(4), Byte.MaxValue)
            End If
            If (res < 0) Then
                ret = res
            End If

            '- CAF filename NOT MANDATORY
            If Not String.IsNullOrEmpty(txtCAFFilename.Text) Then
                If Not IO.File.Exists(txtCAFFilename.Text) And ToolMode = EnuToolMode.TransferToDevice Then
                    ErrorProvider.SetError(txtCAFFilename, "The file does NOT EXIST!")
                    txtCAFFilename.BackColor = Color.Yellow
                    res = -1
                Else
                    ErrorProvider.SetError(txtCAFFilename, "")
                    txtCAFFilename.BackColor = System.Drawing.SystemColors.Window
                    res = 0
                End If
            Else
                ErrorProvider.SetError(txtCAFFilename, "")
                txtCAFFilename.BackColor = System.Drawing.SystemColors.Window
                res = 0
            End If
            If (res < 0) Then
                ret = res
            End If


        Catch ex As Exception
            ret = -999
            ErrHnd(MethodBase.GetCurrentMethod.ReflectedType.FullName, MethodBase.GetCurrentMethod.Name, ex.Message, False)

        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Must run only after ValidateValuesFromUI returned 0, because the Parse calls would throw on
    ''' invalid text. Display-only fields (discovered flag, status, model name, code versions) are
    ''' not written back. The argument is ByRef, so when BtnOK passes the ControllerInfo property
    ''' and it is Nothing, the new instance created here is assigned back to the property when the
    ''' call returns.
    ''' </summary>
    Private Sub GetValuesFromUI(ByRef controllerInfo As ClsControllerInfo)
        Try
            If controllerInfo Is Nothing Then
                controllerInfo = New ClsControllerInfo
            End If

            If Not controllerInfo Is Nothing Then
                With controllerInfo
                    .Selected = chkSelected.Checked
                    .Selected = chkSelected.Checked
                    .ComputerName = txtComputerName.Text
                    .SystemName = txtSystemName.Text
                    .DeviceName = txtDeviceName.Text
                    .ControllerNumber = UInteger.Parse(txtControllerNumber.Text)
                    .InstanceNumber = ULong.Parse(txtInstanceNumber.Text)
                    .CAFFilename = txtCAFFilename.Text
                    .DHCPEnabled = chkDHCPEnabled.Checked
                    .IPAddress = txtIPAddress.Text
                    .IPMask = txtIPMask.Text
                    .IPRouter = txtIPRouter.Text
                    .MacAddress = Byte.Parse(txtMACAddress.Text)
                    .ActivateAfterTransfer = chkActivateAfterTransfer.Checked
                    .EnableLogicWhenActivated = chkEnableLogicWhenActivated.Checked
                End With
            End If
        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod.ReflectedType.FullName, MethodBase.GetCurrentMethod.Name, ex.Message, False)

        End Try
    End Sub

    ''' <summary>
    ''' Permette la selezione del file .caf o del file di destinazione
    ''' </summary>
    ''' <param name="TextBox"></param>
    Private Sub SelectCAFFilename(ByRef TextBox As TextBox)
        Try
            ' In TransferToDevice mode the CAF file is a source to read, so the dialog requires an
            ' existing file. In other modes it is a destination path that may not exist yet.
            Dim bForOpen As Boolean = ToolMode = EnuToolMode.TransferToDevice
            Dim CAFFileName As String = TextBox.Text

            'Initialize the OpenFileDialog and show it
            OpenFileDialog.FileName = ""

            OpenFileDialog.Title = "Please select a CAF file."
            OpenFileDialog.Multiselect = False
            OpenFileDialog.Filter = "CCT (.caf)|*.caf"
            OpenFileDialog.FilterIndex = 1
            OpenFileDialog.CheckFileExists = bForOpen

            If CAFFileName.Length > 0 Then
                ' The previous text is preset in the dialog only when it names an existing file.
                If IO.File.Exists(CAFFileName) Then
                    OpenFileDialog.FileName = CAFFileName
                End If
            End If

            OpenFileDialog.ShowDialog()

            ' An accepted path replaces the text box contents and clears any "does not exist" mark
            ' left by an earlier validation.
            If OpenFileDialog.FileName.Length() > 0 Then
                CAFFileName = OpenFileDialog.FileName
                TextBox.Text = CAFFileName

                ErrorProvider.SetError(TextBox, "")
                TextBox.BackColor = System.Drawing.SystemColors.Window
            End If
        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod.ReflectedType.FullName, MethodBase.GetCurrentMethod.Name, ex.Message, False)

        End Try
    End Sub

    ''' <summary>
    ''' Shows or hides controls according to the bus and the mode. For example, BACnet_MSTP with
    ''' TransferToDevice hides the computer name, controller number and all IP and DHCP controls,
    ''' but keeps the CAF file, code versions and activation checkboxes. In ReadWriteAttribute mode
    ''' the system name, CAF and version controls are hidden as well. Controls not listed here keep
    ''' their designer visibility.
    ''' </summary>
    Private Sub InitControls(ByVal comunicationBusType As EnuComunicationBusType, ByVal toolMode As EnuToolMode)
        Try
            Dim bMstp As Boolean = (comunicationBusType = EnuComunicationBusType.BACnet_MSTP)
            Dim bIp As Boolean = (comunicationBusType = EnuComunicationBusType.BACnet_IP)
            Dim bTransferToDevice As Boolean = (toolMode = EnuToolMode.TransferToDevice)
            Dim bTransferToComputer As Boolean = (toolMode = EnuToolMode.TransferToComputer)
            Dim bReadWriteAttribute As Boolean = (toolMode = EnuToolMode.ReadWriteAttribute)

            lblComputerName.Visible = bIp And (bTransferToDevice Or bTransferToComputer)
            txtComputerName.Visible = bIp And (bTransferToDevice Or bTransferToComputer)
            lblSystemName.Visible = (bTransferToDevice Or bTransferToComputer)
            txtSystemName.Visible = (bTransferToDevice Or bTransferToComputer)
            lblControllerNumber.Visible = bIp
            txtControllerNumber.Visible = bIp
            lblCAFFilename.Visible = (bTransferToDevice Or bTransferToComputer)
            txtCAFFilename.Visible = (bTransferToDevice Or bTransferToComputer)
            btnBrowse_CAFFilename.Visible = (bTransferToDevice Or bTransferToComputer)
            lblDHCPEnabled.Visible = bIp And bTransferToDevice
            chkDHCPEnabled.Visible = bIp And bTransferToDevice
            lblIPAddress.Visible = bIp And bTransferToDevice
            txtIPAddress.Visible = bIp And bTransferToDevice
            lblIPMask.Visible = bIp And bTransferToDevice
            txtIPMask.Visible = bIp And bTransferToDevice
            lblIPRouter.Visible = bIp And bTransferToDevice
            txtIPRouter.Visible = bIp And bTransferToDevice
            lblBootCodeVersion.Visible = bTransferToDevice
            txtBootCodeVersion.Visible = bTransferToDevice
            lblMainCodeVersion.Visible = bTransferToDevice
            txtMainCodeVersion.Visible = bTransferToDevice
            chkActivateAfterTransfer.Visible = bTransferToDevice
            chkEnableLogicWhenActivated.Visible = bTransferToDevice

            ' The CAF label changes only for the two transfer modes. In ReadWriteAttribute mode
            ' the label is hidden anyway.
            If bTransferToDevice Then
                lblCAFFilename.Text = "Resource File (.caf)"
            End If
            If bTransferToComputer Then
                lblCAFFilename.Text = "Destination File (.caf)"
            End If

        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod.ReflectedType.FullName, MethodBase.GetCurrentMethod.Name, ex.Message, False)

        End Try
    End Sub

    ''' <summary>
    ''' Editable fields are enabled only when p_IsValidatedControllerInfo is False and the mode
    ''' allows editing. Most fields need TransferToDevice, while the CAF path also allows
    ''' TransferToComputer. The discovered flag and status are never editable. The two activation
    ''' checkboxes depend on the mode alone, so they stay editable even when the other fields are
    ''' locked.
    ''' </summary>
    Private Sub EnableInputControls(toolMode As EnuToolMode)
        Try
            Dim bTransferToDevice As Boolean = toolMode = EnuToolMode.TransferToDevice
            Dim bTransferToComputer As Boolean = toolMode = EnuToolMode.TransferToComputer
            Dim bReadWriteAttribute As Boolean = toolMode = EnuToolMode.ReadWriteAttribute

            chkSelected.Enabled = Not p_IsValidatedControllerInfo
            chkDiscovered.Enabled = False
            txtJALBERIOStatusDescription.Enabled = False

            'ToolMode = TransferToDevice o 0 = TransferToComputer
            txtComputerName.Enabled = Not p_IsValidatedControllerInfo And bTransferToDevice
            txtSystemName.Enabled = Not p_IsValidatedControllerInfo And bTransferToDevice
            txtDeviceName.Enabled = Not p_IsValidatedControllerInfo And bTransferToDevice
            txtModelName.Enabled = Not p_IsValidatedControllerInfo And bTransferToDevice
            txtControllerNumber.Enabled = Not p_IsValidatedControllerInfo And bTransferToDevice
            txtInstanceNumber.Enabled = Not p_IsValidatedControllerInfo And bTransferToDevice
            txtCAFFilename.Enabled = Not p_IsValidatedControllerInfo And (bTransferToDevice Or bTransferToComputer)
            chkDHCPEnabled.Enabled = Not p_IsValidatedControllerInfo And bTransferToDevice
            txtIPAddress.Enabled = Not p_IsValidatedControllerInfo And bTransferToDevice
            txtIPMask.Enabled = Not p_IsValidatedControllerInfo And bTransferToDevice
            txtIPRouter.Enabled = Not p_IsValidatedControllerInfo And bTransferToDevice

            txtBootCodeVersion.Enabled = Not p_IsValidatedControllerInfo And bTransferToDevice
            txtMainCodeVersion.Enabled = Not p_IsValidatedControllerInfo And bTransferToDevice

            txtMACAddress.Enabled = Not p_IsValidatedControllerInfo And bTransferToDevice
            chkActivateAfterTransfer.Enabled = bTransferToDevice
            chkEnableLogicWhenActivated.Enabled = bTransferToDevice

        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod.ReflectedType.FullName, MethodBase.GetCurrentMethod.Name, ex.Message, False)

        End Try
    End Sub

#End Region

#Region "Control Handlers"

    Private Sub FrmDeviceInfo_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Initialize
        InitForm()
    End Sub

    Private Sub ChkDHCPEnabled_CheckedChanged(sender As Object, e As EventArgs) Handles chkDHCPEnabled.CheckedChanged
        Try
            'gestisce la visibilità dell'IP Addresso e Mask solo se DHCP disattivo
            txtIPAddress.Enabled = Not chkDHCPEnabled.Checked And Not p_IsValidatedControllerInfo
            txtIPMask.Enabled = Not chkDHCPEnabled.Checked And Not p_IsValidatedControllerInfo
            txtIPRouter.Enabled = Not chkDHCPEnabled.Checked And Not p_IsValidatedControllerInfo

        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod.ReflectedType.FullName, MethodBase.GetCurrentMethod.Name, ex.Message, False)

        End Try
    End Sub
    Private Sub BtnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Try
            ' DialogResult is set only when validation passes, and setting it closes a modal form.
            ' On failure the dialog stays open with the bad fields marked.
            If ValidateValuesFromUI() = 0 Then
                GetValuesFromUI(ControllerInfo)
                Me.DialogResult = DialogResult.OK
            End If

        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod.ReflectedType.FullName, MethodBase.GetCurrentMethod.Name, ex.Message, False)

        End Try
    End Sub

    Private Sub BtnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' Closes the dialog without calling GetValuesFromUI, so ControllerInfo keeps its values
        ' from before the form opened.
        Me.DialogResult = DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Removes the yellow mark and the error message as soon as the user edits the box. The
    ''' background colour test avoids clearing an error that is not set. The instance and MAC
    ''' handlers below work the same way.
    ''' </summary>
    Private Sub TxtControllerNumber_TextChanged(sender As Object, e As EventArgs) Handles txtControllerNumber.TextChanged
        Try
            If Not txtControllerNumber.BackColor = System.Drawing.SystemColors.Window Then
                ErrorProvider.SetError(txtControllerNumber, "")
                txtControllerNumber.BackColor = System.Drawing.SystemColors.Window
            End If
        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod.ReflectedType.FullName, MethodBase.GetCurrentMethod.Name, ex.Message, False)

        End Try
    End Sub

    Private Sub TxtInstanceNumber_TextChanged(sender As Object, e As EventArgs) Handles txtInstanceNumber.TextChanged
        Try
            If Not txtInstanceNumber.BackColor = System.Drawing.SystemColors.Window Then
                ErrorProvider.SetError(txtInstanceNumber, "")
                txtInstanceNumber.BackColor = System.Drawing.SystemColors.Window
            End If
        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod.ReflectedType.FullName, MethodBase.GetCurrentMethod.Name, ex.Message, False)

        End Try
    End Sub

    Private Sub TxtMACAddress_TextChanged(sender As Object, e As EventArgs) Handles txtMACAddress.TextChanged
        Try
            If Not txtMACAddress.BackColor = System.Drawing.SystemColors.Window Then
                ErrorProvider.SetError(txtMACAddress, "")
                txtMACAddress.BackColor = System.Drawing.SystemColors.Window
            End If
        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod.ReflectedType.FullName, MethodBase.GetCurrentMethod.Name, ex.Message, False)

        End Try
    End Sub

    Private Sub BtnBrowse_CAFFilename_Click(sender As Object, e As EventArgs) Handles btnBrowse_CAFFilename.Click
        ' Passes the CAF text box so that the chosen path is written straight into it.
        SelectCAFFilename(txtCAFFilename)
    End Sub

#End Region

End Class
