''' <summary>
''' Edits a peer reference held as one string of the form "Name:Number|Name:Number", a device part
''' and an object part, through two combo boxes and two text boxes. On load the string in
''' PeerReferenceValue is split into the four properties, and those are shown in the controls. On OK
''' the inputs are validated, written back to the four properties, and joined again into
''' PeerReferenceValue before the dialog closes with OK. A caller sets PeerReferenceValue before
''' showing the form and reads it, or the four parts, after an OK result. Cancel leaves every
''' property as it was.
''' </summary>
Public Class FrmPeerReference

    Private m_IsComboLoaded As Boolean = False

    Private Const DEV_INSTANCE_NAME As String = "Device"
    Private Const DEV_INSTANCE_NUMBER As Integer = 1
    Private Const OBJECT_IDENTIFIER_NAME As String = "Peer to Peer Disabled"
    Private Const OBJECT_IDENTIFIER_INSTANCE As Integer = 1

    ''' <summary>
    ''' The default is "Device:1|Peer to Peer Disabled:1", the same layout that the load code parses
    ''' and SetPeerReferenceValue builds.
    ''' </summary>
    Friend Property PeerReferenceValue As String = "Device:" & DEV_INSTANCE_NUMBER.ToString & "|" & "Peer to Peer Disabled" & ":" & OBJECT_IDENTIFIER_INSTANCE.ToString
    Friend Property DevInstanceName As String = DEV_INSTANCE_NAME ' "Device"
    Friend Property DevInstanceNumber As Integer = DEV_INSTANCE_NUMBER
    Friend Property ObjectIdentifierName As String = OBJECT_IDENTIFIER_NAME
    Friend Property ObjectIdentifierInstance As Integer = OBJECT_IDENTIFIER_INSTANCE

    Private Sub FrmPeerReference_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            ' Clears any result left from an earlier close, so a form instance shown again starts
            ' without one.
            Me.DialogResult = DialogResult.None

            LoadCombo()
            ' When PeerReferenceValue is empty, parsing is skipped and the controls show the
            ' current property values.
            If PeerReferenceValue.Length > 0 Then
                Dim arDevObj As String()
                Dim arDev As String()
                Dim arObj As String()

                ' Parse the string Peer Reference Value and
                ' assign values to the properties
                arDevObj = Split(PeerReferenceValue, "|")
                ' The split must give exactly two parts, and each part must split on ":" into
                ' exactly two pieces. Otherwise the properties keep their current values. For
                ' example, "Device:5|AI:3" gives "Device" and 5 for the device part, and "AI" and
                ' 3 for the object part.
                If arDevObj.GetUpperBound(0) = 1 Then
                    arDev = Split(arDevObj(0), ":")
                    arObj = Split(arDevObj(1), ":")
                    If arObj.GetUpperBound(0) = 1 AndAlso arDev.GetUpperBound(0) = 1 Then
                        DevInstanceName = arDev(0)
                        ' A non-numeric or overflowing number throws here. The handler then
                        ' reports the error, and the controls below are not filled.
                        ' DevInstanceName may already hold the new name at that point.
                        DevInstanceNumber = Integer.Parse(arDev(1))
                        ObjectIdentifierName = arObj(0)
                        ObjectIdentifierInstance = Integer.Parse(arObj(1))
                    End If
                End If
            End If
            ' Setting Text replaces the combo selection made in LoadCombo with the parsed or
            ' current name.
            CmbDevInstanceNumber.Text = DevInstanceName
            TxtDevInstanceNumber.Text = DevInstanceNumber.ToString
            CmbObjectIdentifier.Text = ObjectIdentifierName
            TxtObjectIdentifierInstance.Text = ObjectIdentifierInstance.ToString

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    Private Sub LoadCombo()
        Try
            ' The flag makes the lists fill only once per form instance, so a reused form does not
            ' add duplicate items.
            If Not m_IsComboLoaded Then
                With CmbDevInstanceNumber
                    .Items.Clear()
                    .Items.Add(DEV_INSTANCE_NAME)
                    .SelectedIndex = 0
                End With

                With CmbObjectIdentifier
                    .Items.Clear()
                    .Items.Add("AI")
                    .Items.Add("AO")
                    .Items.Add("AV")
                    .Items.Add("Access Credential")
                    .Items.Add("Access Door")
                    .Items.Add("Access Point")
                    .Items.Add("Access Rights")
                    .Items.Add("Access User")
                    .Items.Add("Access Zone")
                    .Items.Add("Accumulator")
                    .Items.Add("Alert Enrollment")
                    .Items.Add("Averaging")
                    .Items.Add("BACnet Timer")
                    .Items.Add("BI")
                    .Items.Add("BO")
                    .Items.Add("BV")
                    .Items.Add("Binary Lighting output")
                    .Items.Add("Bitstring Value")
                    .Items.Add("Calendar")
                    .Items.Add("Channel")
                    .Items.Add("Characterstring Value")
                    .Items.Add("Command")
                    .Items.Add("Credential Data Input")
                    .Items.Add("Date Pattern Value")
                    .Items.Add("Date Value")
                    .Items.Add("Datetime Pattern Value")
                    .Items.Add("Datetime Value")
                    .Items.Add("Elevator Group")
                    .Items.Add("Escalator")
                    .Items.Add("Event Enrollment")
                    .Items.Add("Event Log")
                    .Items.Add("File")
                    .Items.Add("Global Group")
                    .Items.Add("Group")
                    .Items.Add("Integer Value")
                    .Items.Add("Large Analog value")
                    .Items.Add("Life Safety Point")
                    .Items.Add("Life Safety Zone")
                    .Items.Add("Lift")
                    .Items.Add("Lighting Output")
                    .Items.Add("Load Control")
                    .Items.Add("Loop")
                    .Items.Add("MI")
                    .Items.Add("MO")
                    .Items.Add("MV")
                    .Items.Add("Network Port")
                    .Items.Add("Network Security")
                    .Items.Add("Notification")
                    .Items.Add("Notification Forwarder")
                    .Items.Add("Octectstring Value")
                    .Items.Add(OBJECT_IDENTIFIER_NAME)
                    .Items.Add("Positive Integer Value")
                    .Items.Add("Program")
                    .Items.Add("Pulse Converter")
                    .Items.Add("Schedule")
                    .Items.Add("Structured View")
                    .Items.Add("Time Pattern Value")
                    .Items.Add("Time Value")
                    .Items.Add("Trend Log")
                    .Items.Add("Trend Log Multiple")

                    ' Index 50 is the OBJECT_IDENTIFIER_NAME item, the 51st one added. If an item
                    ' is inserted or removed above it, this index must change.
                    .SelectedIndex = 50
                End With

                m_IsComboLoaded = True
            End If

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    Private Function ValidateValuesFromUI() As Integer
        ' Zero means both boxes passed. A negative value means a failure, and -999 marks an
        ' exception raised while validating.
        Dim ValidationResult As Integer = 0

        Try
            Dim retVal As Integer = 0
            ' Both boxes are checked even when the first one fails. If both fail, the second box's
            ' code is the one returned.
            retVal = ValidateBlankTextBox(TxtDevInstanceNumber, ErrorProvider)
            ' The range is 0 to 4194303. Because 4194303 is far below Integer.MaxValue
            ' (2147483647), the Integer.Parse calls in SetPeerReferenceValue cannot overflow once
            ' this passes.
            If retVal = 0 Then retVal = ValidateNumericTextBox(TxtDevInstanceNumber, ErrorProvider, GetType(ULong).Name, 0UL, 4194303UL)
            If retVal < 0 Then ValidationResult = retVal

            retVal = ValidateBlankTextBox(TxtObjectIdentifierInstance, ErrorProvider)
            If retVal = 0 Then retVal = ValidateNumericTextBox(TxtObjectIdentifierInstance, ErrorProvider, GetType(ULong).Name, 0UL, 4194303UL)
            If retVal < 0 Then ValidationResult = retVal

        Catch ex As Exception
            ValidationResult = -999
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return ValidationResult
    End Function

    Private Sub SetPeerReferenceValue()
        Try
            ' Validation runs again here because this method sets the properties itself. It does
            ' not rely on the caller having checked first.
            If ValidateValuesFromUI() = 0 Then
                DevInstanceName = CmbDevInstanceNumber.Text
                DevInstanceNumber = Integer.Parse(TxtDevInstanceNumber.Text)
                ObjectIdentifierName = CmbObjectIdentifier.Text
                ObjectIdentifierInstance = Integer.Parse(TxtObjectIdentifierInstance.Text)
                ' The output uses the same layout that the load code parses. For example,
                ' "Device", "12", "AI" and "7" give "Device:12|AI:7".
                PeerReferenceValue = DevInstanceName & ":" & DevInstanceNumber.ToString & "|" & ObjectIdentifierName & ":" & ObjectIdentifierInstance.ToString
            Else
                ' Values were incorrect from UI
                ' Reset values to empty
                DevInstanceName = ""
                DevInstanceNumber = 0
                ObjectIdentifierName = ""
                ObjectIdentifierInstance = 0
                Me.PeerReferenceValue = ""
            End If

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    Private Sub BtnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' When validation fails, the dialog stays open and no result is set, so the user can
        ' correct the input.
        If ValidateValuesFromUI() = 0 Then
            SetPeerReferenceValue()
            DialogResult = DialogResult.OK
            Close()
        End If

    End Sub

    Private Sub BtnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' The properties are not touched, so a caller that ignores the Cancel result still reads
        ' the values it passed in.
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    Private Sub TxtDevInstanceNumber_TextChanged(sender As Object, e As EventArgs) Handles TxtDevInstanceNumber.TextChanged
        Try
            ' The marker is only cleared when the box is not already white, so ordinary typing
            ' does no extra work once the field is clean.
            If Not TxtDevInstanceNumber.BackColor = Color.White Then
                ErrorProvider.SetError(TxtDevInstanceNumber, "")
                TxtDevInstanceNumber.BackColor = Color.White
            End If
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    Private Sub TxtObjectIdentifier_TextChanged(sender As Object, e As EventArgs) Handles TxtObjectIdentifierInstance.TextChanged
        Try
            ' Works the same way as the device-number handler: the first edit after a failed check
            ' clears the marker and restores the white background.
            If Not TxtObjectIdentifierInstance.BackColor = Color.White Then
                ErrorProvider.SetError(TxtObjectIdentifierInstance, "")
                TxtObjectIdentifierInstance.BackColor = Color.White
            End If
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

End Class
