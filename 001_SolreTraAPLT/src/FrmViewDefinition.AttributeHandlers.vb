Imports System.Text.RegularExpressions

''' <summary>
''' The view definition handlers the designer names: import/export, the attribute browse and the
''' view column checks.
''' </summary>
Partial Public Class FrmViewDefinition

    ''' <summary>
    ''' Matches the whole text: AV, BV or MV in any letter case, a colon, then one or more digits.
    ''' For example "bv:12" passes, while "AV:" and "AV:12a" fail. It is shared by the Validating
    ''' handler and IsValidValue, so both apply the same rule.
    ''' </summary>
    Private Shared ReadOnly AttributeNamePattern As New Regex("^(AV|BV|MV):\d+$", RegexOptions.IgnoreCase)

    Private Sub TsbView_ImpCCTAttrTemplate_Click(sender As Object, e As EventArgs) Handles TsbView_ImpCCTAttrTemplate.Click
        ImportCCTAttributeTemplate()
    End Sub

    Private Sub TsbView_Export_Click(sender As Object, e As EventArgs) Handles tsbView_Export.Click
        ExportViewDefinition()
    End Sub

    Private Sub TsbView_Import_Click(sender As Object, e As EventArgs) Handles tsbView_Import.Click
        ImportViewDefinition()
    End Sub

    Private Sub BtnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' The flag is set before Close, so it already holds True when the form's closing events
        ' run.
        mblnDoCancel = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Exports the columns of the selected view as a MAP bulk template (JSON).
    ''' </summary>
    Private Sub TsmViewCol_ExportAttrTemplateMAP_Click(sender As Object, e As EventArgs) Handles tsmViewCol_ExportAttrTemplateMAP.Click
        Try
            ' A null or empty configured export folder falls back to the blank export path.
            Dim strFolder As String = If(String.IsNullOrEmpty(pInitSettings.ExportFolderPath), pGlobalInfo.BlankExportPath, pInitSettings.ExportFolderPath)
            SaveFileDialog.Title = "Please enter or select the MAP attribute template file."
            SaveFileDialog.Filter = "MAP attribute template (.json)|*.json"
            SaveFileDialog.FilterIndex = 1
            SaveFileDialog.InitialDirectory = strFolder
            ' The default name carries the time to the second, so exports made in different
            ' seconds get different names.
            SaveFileDialog.FileName = "Exp_MAPTemplate_" & Format(DateTime.Now, "yyyyMMdd_HHmmss")
            ' The length check stops an OK with an empty file name from reaching the export.
            If SaveFileDialog.ShowDialog(Me) = DialogResult.OK AndAlso SaveFileDialog.FileName.Length > 0 Then
                ' Every row of vViewColumn is exported; that table holds only the selected view's
                ' columns. A return of 0 means success, and any other value gets the generic error
                ' box. Exceptions go to ErrHnd instead.
                Select Case ModBulkTemplate.ExportBulkTemplateMAP(RefData_DS.vViewColumn, SaveFileDialog.FileName)
                    Case 0
                        MsgBox("Exporting process successfully completed.", MsgBoxStyle.Information, "Exporting MAP attribute template.")
                    Case Else
                        MsgBox("Unexpected error occurred during exporting process.", MsgBoxStyle.Exclamation, "Exporting MAP attribute template.")
                End Select
            End If
        Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Picks the object of the column in a CAF; the property combo then offers its attributes.
    ''' </summary>
    Private Sub BtnAttributeName_Browse_Click(sender As Object, e As EventArgs) Handles btnAttributeName_Browse.Click
        Try
            ' The selector is created on first use, and the same instance is shown again on later
            ' clicks.
            If p_CAFObjSelector Is Nothing Then p_CAFObjSelector = New FrmCAFObjSelector()
            ' Cancel, or OK with no object chosen, leaves the fields and the dirty state
            ' untouched.
            If p_CAFObjSelector.ShowDialog(Me) = DialogResult.OK AndAlso p_CAFObjSelector.SelectedObject IsNot Nothing Then
                ' This object is kept so that GetViewColPropsValue writes its reference, name,
                ' description, instance and type into the row on save.
                _selectedObjectInfo = p_CAFObjSelector.SelectedObject
                txtViewCol_AttributeName.Text = p_CAFObjSelector.AttributeName
                ' Rebinding the combo ends with the first attribute selected, and that selection
                ' fills the property ID, property name and data type boxes.
                LoadViewColPropertyCombo(_selectedObjectInfo.ObjectType_ID)
                SetViewColDataRowAsDirty()
            End If
        Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    Private Sub LoadViewColPropertyCombo(ByVal objectTypeId As Integer)
        ' While this flag is set, SelectedIndexChanged events raised by rebinding and by the reset
        ' to -1 are ignored. Finally clears the flag even if binding throws.
        mblnIsViewColObjPropertyComboLoading = True
        Try
            ' AV attributes are the default: any object type ID that matches neither the BV ID nor
            ' the MV ID gets the AV list.
            Dim dt As Utils_DS.ObjectAttributeDataTable = mdtAV_Attribute
            If objectTypeId = GetObjectType_ID("BV") Then dt = mdtBV_Attribute
            If objectTypeId = GetObjectType_ID("MV") Then dt = mdtMV_Attribute
            ' Unbinding first means the display and value member names are set while there is no
            ' source, and the new table is then bound once with the right names.
            cmbViewCol_PropertyID.DataSource = Nothing
            cmbViewCol_PropertyID.DisplayMember = dt.DescriptionColumn.ColumnName
            cmbViewCol_PropertyID.ValueMember = dt.IDColumn.ColumnName
            cmbViewCol_PropertyID.DataSource = dt
            cmbViewCol_PropertyID.SelectedIndex = -1
        Finally
            ' The flag is cleared before the index-0 selection below, so that selection does reach
            ' the SelectedIndexChanged handler and fills the boxes.
            mblnIsViewColObjPropertyComboLoading = False
        End Try
        ' The combo stays hidden (designer): the column takes the object's first property, its default value.
        If cmbViewCol_PropertyID.Items.Count > 0 Then cmbViewCol_PropertyID.SelectedIndex = 0
    End Sub

    Private Sub CmbViewCol_PropertyID_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbViewCol_PropertyID.SelectedIndexChanged
        Try
            If mblnIsViewColObjPropertyComboLoading Then Exit Sub
            Dim row As DataRowView = TryCast(cmbViewCol_PropertyID.SelectedItem, DataRowView)
            ' With no selection, SelectedItem is not a DataRowView, so nothing is copied.
            If row Is Nothing Then Exit Sub
            Dim attr As Utils_DS.ObjectAttributeRow = CType(row.Row, Utils_DS.ObjectAttributeRow)
            ' Only these text boxes are read on save, so the combo matters only through what it
            ' copies into them.
            txtViewCol_PropertyID.Text = attr.ID.ToString
            txtViewCol_Property.Text = attr.Description
            txtViewCol_DataType.Text = attr.DataType
            SetViewColDataRowAsDirty()
        Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Marks a malformed name (the box is read-only: focus is not held in it; the browse button mends it, saving refuses it).
    ''' </summary>
    Private Sub TxtViewCol_AttributeName_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtViewCol_AttributeName.Validating
        ' An empty name is accepted here and clears the mark; only non-empty text that fails the
        ' pattern is flagged.
        If txtViewCol_AttributeName.Text.Length > 0 AndAlso Not AttributeNamePattern.IsMatch(txtViewCol_AttributeName.Text) Then
            ErrorProvider.SetError(txtViewCol_AttributeName, "The attribute name must read like AV:1331 (AV, BV or MV, a colon and the instance).")
        Else
            ErrorProvider.SetError(txtViewCol_AttributeName, "")
        End If
    End Sub

    ''' <summary>
    ''' Limits belong to numbers and a maximum length to strings: the other boxes are closed while
    ''' the column is edited.
    ''' </summary>
    Private Sub TxtViewCol_DataType_TextChanged(sender As Object, e As EventArgs) Handles txtViewCol_DataType.TextChanged
        ' Outside edit mode, rendering a row's data type leaves the boxes as they are.
        ' SetViewColEditMode(True) opens all three boxes regardless of type, so this handler
        ' narrows them only when the type text changes afterwards.
        If Not mblnIsViewColEditMode Then Exit Sub
        Dim dataType As String = txtViewCol_DataType.Text.ToUpper
        ' A type counts as numeric if it is exactly FLOAT or contains INT, LONG or SHORT anywhere.
        ' For example, UINT16 counts as a number, but DOUBLE does not.
        Dim isNumber As Boolean = (dataType = "FLOAT" OrElse dataType.Contains("INT") OrElse dataType.Contains("LONG") OrElse dataType.Contains("SHORT"))
        SetEditMode_TextBox(isNumber, txtViewCol_LowLimitValue)
        SetEditMode_TextBox(isNumber, txtViewCol_HighLimitValue)
        ' Only the exact type STRING gets a maximum length.
        SetEditMode_TextBox(dataType = "STRING", txtViewCol_MaxLength)
    End Sub

    ''' <summary>
    ''' Checks the column values before they are stored: the attribute name, numeric limits in
    ''' order with the default between them, and a default no longer than the maximum length.
    ''' </summary>
    Private Function IsValidValue() As Boolean
        ' Every check runs rather than stopping at the first failure, so all bad boxes are marked
        ' at once.
        Dim valid As Boolean = True
        If txtViewCol_AttributeName.Text.Length > 0 AndAlso Not AttributeNamePattern.IsMatch(txtViewCol_AttributeName.Text) Then
            ErrorProvider.SetError(txtViewCol_AttributeName, "The attribute name must read like AV:1331.")
            valid = False
        End If
        Dim dataType As String = txtViewCol_DataType.Text.ToUpper
        ' This must use the same numeric test as the TextChanged handler, so the boxes that are
        ' open and the boxes that are checked agree.
        If dataType = "FLOAT" OrElse dataType.Contains("INT") OrElse dataType.Contains("LONG") OrElse dataType.Contains("SHORT") Then
            For Each txt As TextBox In New TextBox() {txtViewCol_LowLimitValue, txtViewCol_HighLimitValue, txtViewCol_DefaultValue}
                ' Empty boxes pass this test.
                If txt.Text.Length > 0 AndAlso Not IsNumeric(txt.Text) Then
                    ErrorProvider.SetError(txt, "A number is expected.")
                    valid = False
                End If
            Next
            ' The range checks run only when the earlier checks passed, so CDbl never receives
            ' text that failed IsNumeric.
            If valid Then
                ' An empty limit means no bound on that side. For example, an empty low, a high of
                ' 10 and a default of 12 fails, while a default of -1000 passes.
                Dim low As Double = If(txtViewCol_LowLimitValue.Text.Length > 0, CDbl(txtViewCol_LowLimitValue.Text), Double.MinValue)
                Dim high As Double = If(txtViewCol_HighLimitValue.Text.Length > 0, CDbl(txtViewCol_HighLimitValue.Text), Double.MaxValue)
                ' Equal limits are allowed. Low 5 with high 3 flags the high box, and in that case
                ' the default is not checked.
                If low > high Then
                    ErrorProvider.SetError(txtViewCol_HighLimitValue, "The high limit is below the low limit.")
                    valid = False
                ElseIf txtViewCol_DefaultValue.Text.Length > 0 AndAlso (CDbl(txtViewCol_DefaultValue.Text) < low OrElse CDbl(txtViewCol_DefaultValue.Text) > high) Then
                    ErrorProvider.SetError(txtViewCol_DefaultValue, "The default value is outside the limits.")
                    valid = False
                End If
            End If
        ElseIf dataType = "STRING" Then
            ' A maximum length of 0 or below puts no limit on the default. For example, a maximum
            ' of 5 with the default "abcdef" (6 characters) fails.
            Dim maxLength As Integer = ModUtility.GetInt(txtViewCol_MaxLength.Text, 0, 0)
            If maxLength > 0 AndAlso txtViewCol_DefaultValue.Text.Length > maxLength Then
                ErrorProvider.SetError(txtViewCol_DefaultValue, "The default value is longer than the maximum length.")
                valid = False
            End If
        End If
        Return valid
    End Function

End Class
