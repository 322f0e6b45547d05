''' <summary>
''' Dialog that gathers the settings for one new controller into a ClsControllerInfo and hands it
''' back through the ControllerInfo property. On Load, InitForm shows or hides the network fields
''' according to ComunicationBusType. It then proposes the next controller number, instance number
''' and MAC address from the device table given to the constructor, and renders the values into the
''' controls. OK runs ValidateValuesFromUI, then GetValuesFromUI copies every control back into
''' ControllerInfo and closes with DialogResult.OK; Cancel closes without copying anything. Because
''' Load reads both properties, the caller must set them before showing the form and read
''' ControllerInfo afterwards.
''' </summary>
Public Class FrmAddDevice
    Private Const DICT_CONTEXT As String = "frmAddDevice"
    ''' <summary>
    ''' Device table supplied by the caller; it is only read here, in InitForm, to find the highest
    ''' numbers already in use.
    ''' </summary>
    Private _dtDeviceList As Utils_DS.DeviceListDataTable = Nothing

    ''' <summary>
    ''' The tab order is fixed once at construction; any failure is passed to ErrHnd and the
    ''' half-built form is still returned.
    ''' </summary>
    Public Sub New(ByRef dtDeviceList As Utils_DS.DeviceListDataTable)
        Try
            InitializeComponent()

            _dtDeviceList = dtDeviceList

            SetControlTabIndex()

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' A missing ControllerInfo is replaced by a new instance, so the numbering and flag steps
    ''' below always have an object to write to.
    ''' </summary>
    Private Sub InitForm()
        Try
            InitByComunicationBusType(Me.ComunicationBusType)

            If Me.ControllerInfo Is Nothing Then
                Me.ControllerInfo = New ClsControllerInfo
            End If

            If Not Me.ControllerInfo Is Nothing Then
                ' Proposed numbers are taken from existing rows only when the table has any;
                ' otherwise fixed starting values are used.
                If _dtDeviceList.Select().Length > 0 Then

                    Dim dv As DataView = Nothing

                    ' Each DataView is sorted descending so that dv(0) is the row with the largest
                    ' value; for example, controller numbers 3 and 7 give a proposal of 8.
                    dv = New DataView(_dtDeviceList, "", "ControllerNumber DESC", DataViewRowState.CurrentRows)

                    If Not dv Is Nothing Then
                        Me.ControllerInfo.ControllerNumber = 1 + CType(dv(0).Item("ControllerNumber").ToString, UInteger)
                        dv = Nothing
                    End If

                    ' The same max-plus-one rule applies to instance numbers, independently of the
                    ' controller number; instance numbers 5 and 2 give 6.
                    dv = New DataView(_dtDeviceList, "", "InstanceNumber DESC", DataViewRowState.CurrentRows)

                    If Not dv Is Nothing Then
                        Me.ControllerInfo.InstanceNumber = CUInt(1 + CType(dv(0).Item("InstanceNumber").ToString, UInteger))
                        dv = Nothing
                    End If

                    dv = New DataView(_dtDeviceList, "", "MACAddress DESC", DataViewRowState.CurrentRows)

                    If Not dv Is Nothing Then
                        ' At Byte.MaxValue (255) the increment would overflow, so MacAddress is
                        ' left at whatever ControllerInfo already held; a highest value of 12
                        ' gives 13.
                        Dim highestMacAddress As Byte = CType(dv(0).Item("MACAddress").ToString, Byte)
                        If highestMacAddress < Byte.MaxValue Then
                            Me.ControllerInfo.MacAddress = CByte(highestMacAddress + 1)
                        End If
                        dv = Nothing
                    End If
                Else

                    Me.ControllerInfo.ControllerNumber = 1
                    Me.ControllerInfo.InstanceNumber = 1
                    Me.ControllerInfo.MacAddress = 4

                End If

                ' These flags are overwritten on every load in both branches, so values preset by
                ' the caller for them do not survive.
                Me.ControllerInfo.Selected = False
                Me.ControllerInfo.Discovered = False
                Me.ControllerInfo.DHCPEnabled = True
                Me.ControllerInfo.EnableLogicWhenActivated = True

            End If

            RenderControllerInfo(Me.ControllerInfo)
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Numbers run upward from 1 in the order the fields are meant to be visited; a new control
    ''' needs its own step inserted here, otherwise it falls outside this sequence.
    ''' </summary>
    Private Sub SetControlTabIndex()
        Try
            Dim tabIndex As Integer = 0

            tabIndex += 1
            chkSelected.TabIndex = tabIndex

            tabIndex += 1
            txtSystemName.TabIndex = tabIndex

            tabIndex += 1
            txtDeviceName.TabIndex = tabIndex

            tabIndex += 1
            txtInstanceNumber.TabIndex = tabIndex

            tabIndex += 1
            txtMACAddress.TabIndex = tabIndex

            tabIndex += 1
            txtComputerName.TabIndex = tabIndex

            tabIndex += 1
            txtControllerNumber.TabIndex = tabIndex

            tabIndex += 1
            txtCAFfilename.TabIndex = tabIndex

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
            chkActivateAfterTransfer.TabIndex = tabIndex

            tabIndex += 1
            chkEnableLogicWhenActivated.TabIndex = tabIndex


            tabIndex += 1
            btnOK.TabIndex = tabIndex

            tabIndex += 1
            btnCancel.TabIndex = tabIndex
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Copies every field into its control. Assigning chkDHCPEnabled.Checked raises
    ''' ChkDHCPEnabled_CheckedChanged when the value changes, which sets whether the IP boxes are
    ''' enabled. A Nothing argument leaves the controls untouched.
    ''' </summary>
    Private Sub RenderControllerInfo(ByRef controllerInfo As ClsControllerInfo)
        Try
            If Not controllerInfo Is Nothing Then
                With controllerInfo
                    chkSelected.Checked = .Selected
                    txtComputerName.Text = .ComputerName
                    txtSystemName.Text = .SystemName
                    txtDeviceName.Text = .DeviceName
                    txtControllerNumber.Text = .ControllerNumber.ToString
                    txtInstanceNumber.Text = .InstanceNumber.ToString
                    txtCAFfilename.Text = .CAFFilename
                    chkDHCPEnabled.Checked = .DHCPEnabled
                    txtIPAddress.Text = .IPAddress
                    txtIPMask.Text = .IPMask
                    txtIPRouter.Text = .IPRouter
                    txtMACAddress.Text = .MacAddress.ToString
                    chkActivateAfterTransfer.Checked = .ActivateAfterTransfer
                    chkEnableLogicWhenActivated.Checked = .EnableLogicWhenActivated
                End With
            End If
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns 0 when all three numeric boxes parse and -1 otherwise. The types match the Parse
    ''' calls in GetValuesFromUI, so those calls cannot fail once this returns 0.
    ''' </summary>
    Private Function ValidateValuesFromUI() As Integer
        Dim iResult As Integer = 0
        Dim controllerNumber As UInt32
        Dim instanceNumber As UInt64
        Dim macAddress As Byte

        ' OrElse stops at the first failure; "256" or "abc" in the MAC box fails Byte.TryParse,
        ' and a negative controller number fails UInt32.TryParse.
        If Not UInt32.TryParse(txtControllerNumber.Text, controllerNumber) OrElse Not UInt64.TryParse(txtInstanceNumber.Text, instanceNumber) OrElse Not Byte.TryParse(txtMACAddress.Text, macAddress) Then
            iResult = -1
        End If

        Try


        Catch ex As Exception
            iResult = -999
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try

        Return iResult
    End Function

    ''' <summary>
    ''' The parameter is ByRef so that an instance created here reaches the caller; passing the
    ''' ControllerInfo property copies the new reference back into it.
    ''' </summary>
    Private Sub GetValuesFromUI(ByRef controllerInfo As ClsControllerInfo)
        Try
            If controllerInfo Is Nothing Then
                controllerInfo = New ClsControllerInfo
            End If

            If Not controllerInfo Is Nothing Then
                With controllerInfo
                    .Selected = chkSelected.Checked
                    .ComputerName = txtComputerName.Text
                    .SystemName = txtSystemName.Text
                    .DeviceName = txtDeviceName.Text
                    ' Parse throws on bad text, so this relies on ValidateValuesFromUI having
                    ' returned 0 first; even the hidden controller number box must still hold a
                    ' valid number.
                    .ControllerNumber = UInt32.Parse(txtControllerNumber.Text)
                    .InstanceNumber = UInt64.Parse(txtInstanceNumber.Text)
                    .CAFFilename = txtCAFfilename.Text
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
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' The dialog is reconfigured on every call, and the box's current text is preselected only
    ''' when it names an existing file.
    ''' </summary>
    Private Sub SelectCAFFilename(ByRef textBox As TextBox)
        Try
            Dim tmpValue As String = textBox.Text

            OpenFileDialog.FileName = ""
            OpenFileDialog.Title = "Please select a .CAF file."
            OpenFileDialog.Multiselect = False
            OpenFileDialog.Filter = "CCT (.caf)|*.caf"
            OpenFileDialog.FilterIndex = 1

            If tmpValue.Length > 0 Then
                ' The current text is preselected only when it names an existing file.
                If IO.File.Exists(tmpValue) = True Then
                    OpenFileDialog.FileName = tmpValue
                End If
            End If

            ' The dialog result is not checked. After Cancel, FileName still holds the preselected
            ' path or an empty string, so the text box either gets its own value back or stays as
            ' it was.
            OpenFileDialog.ShowDialog()
            If OpenFileDialog.FileName.Length > 0 Then
                tmpValue = OpenFileDialog.FileName
                textBox.Text = tmpValue
                ' Any error mark and highlight on the box are cleared once a file has been chosen.
                ErrorProvider.SetError(textBox, "")
                textBox.BackColor = Color.White
            End If
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Serves as both input (the defaults shown on load) and output (the values filled in on OK).
    ''' </summary>
    Public Property ControllerInfo As ClsControllerInfo
    ''' <summary>
    ''' Only BACnet_IP shows the computer name, controller number, DHCP and IP fields. For other bus
    ''' types they are hidden, but GetValuesFromUI still reads them, so the rendered defaults must
    ''' stay in them.
    ''' </summary>
    Private Sub InitByComunicationBusType(comunicationBusType As EnuComunicationBusType)
        Try

            lblComputerName.Visible = (comunicationBusType = EnuComunicationBusType.BACnet_IP)
            txtComputerName.Visible = (comunicationBusType = EnuComunicationBusType.BACnet_IP)
            lblControllerNumber.Visible = (comunicationBusType = EnuComunicationBusType.BACnet_IP)
            txtControllerNumber.Visible = (comunicationBusType = EnuComunicationBusType.BACnet_IP)
            lblDHCPEnabled.Visible = (comunicationBusType = EnuComunicationBusType.BACnet_IP)
            chkDHCPEnabled.Visible = (comunicationBusType = EnuComunicationBusType.BACnet_IP)
            lblIPAddress.Visible = (comunicationBusType = EnuComunicationBusType.BACnet_IP)
            txtIPAddress.Visible = (comunicationBusType = EnuComunicationBusType.BACnet_IP)
            lblIPRouter.Visible = (comunicationBusType = EnuComunicationBusType.BACnet_IP)
            txtIPRouter.Visible = (comunicationBusType = EnuComunicationBusType.BACnet_IP)
            lblIPMask.Visible = (comunicationBusType = EnuComunicationBusType.BACnet_IP)
            txtIPMask.Visible = (comunicationBusType = EnuComunicationBusType.BACnet_IP)

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Defaults to BACnet_IP; it takes effect only if set before Load runs InitForm.
    ''' </summary>
    Friend Property ComunicationBusType As EnuComunicationBusType = EnuComunicationBusType.BACnet_IP

    ''' <summary>
    ''' Initialisation runs here rather than in the constructor so that properties set after
    ''' construction are seen.
    ''' </summary>
    Private Sub FrmAddDevice_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        InitForm()
    End Sub

    ''' <summary>
    ''' Manual IP fields can be edited only while DHCP is off.
    ''' </summary>
    Private Sub ChkDHCPEnabled_CheckedChanged(sender As Object, e As EventArgs) Handles chkDHCPEnabled.CheckedChanged
        Try
            txtIPAddress.Enabled = (chkDHCPEnabled.Checked = False)
            txtIPMask.Enabled = (chkDHCPEnabled.Checked = False)
            txtIPRouter.Enabled = (chkDHCPEnabled.Checked = False)
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub

    Private Sub BtnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Try
            ' Invalid input leaves the dialog open with no message and ControllerInfo unchanged;
            ' setting DialogResult closes the modal form.
            If ValidateValuesFromUI() = 0 Then
                GetValuesFromUI(Me.ControllerInfo)
                Me.DialogResult = DialogResult.OK
            End If

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Closes without calling GetValuesFromUI, so ControllerInfo keeps the proposed defaults
    ''' computed in InitForm.
    ''' </summary>
    Private Sub BtnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' The error mark is cleared only when the box is not white, so edits to a box that was never
    ''' flagged do nothing.
    ''' </summary>
    Private Sub TxtControllerNumber_TextChanged(sender As Object, e As EventArgs) Handles txtControllerNumber.TextChanged
        Try
            If txtControllerNumber.BackColor <> Color.White Then
                ErrorProvider.SetError(txtControllerNumber, "")
                txtControllerNumber.BackColor = Color.White
            End If
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same reset rule as for the controller number box, applied to the instance number.
    ''' </summary>
    Private Sub TxtInstanceNumber_TextChanged(sender As Object, e As EventArgs) Handles txtInstanceNumber.TextChanged
        Try
            If txtInstanceNumber.BackColor <> Color.White Then
                ErrorProvider.SetError(txtInstanceNumber, "")
                txtInstanceNumber.BackColor = Color.White
            End If
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same reset rule, applied to the MAC address box.
    ''' </summary>
    Private Sub TxtMACAddress_TextChanged(sender As Object, e As EventArgs) Handles txtMACAddress.TextChanged
        Try
            If txtMACAddress.BackColor <> Color.White Then
                ErrorProvider.SetError(txtMACAddress, "")
                txtMACAddress.BackColor = Color.White
            End If
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' The selected path is written straight into txtCAFfilename; GetValuesFromUI later copies it
    ''' without checking that the file exists.
    ''' </summary>
    Private Sub BtnBrowse_CAFFilename_Click(sender As Object, e As EventArgs) Handles btnBrowse_CAFFilename.Click
        SelectCAFFilename(txtCAFfilename)
    End Sub
End Class
