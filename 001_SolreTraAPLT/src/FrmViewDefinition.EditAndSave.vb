' Edits view definitions and their column definitions in the in-memory dataset RefData_DS, with
' one path for views (tView, dgvView) and a parallel path for columns, which are edited in the
' working table vViewColumn and copied into tViewColumn. Selecting a grid row runs
' Set...PropsValue, which points mdrSelected...GridRow at the bound row, renders it and leaves
' edit mode. Add... builds a detached row with the next free ID and enters edit mode, and Save...
' copies the form fields back through Get...PropsValue, adds or merges the row and reloads. The
' mblnIs...GridLoading flags make the selection handlers ignore events while tables are rebuilt,
' and the view with ID 1 cannot be edited or deleted. Each method catches exceptions and passes
' them to ErrHnd; the functions return 0 on success, -99 when they stop early and -999 on an
' exception.
Partial Public Class FrmViewDefinition
    Inherits Form

#Region "Public Methods"

    ''' <summary>
    ''' Rebuilds vViewColumn from tViewColumn for the selected view, but only when the column grid
    ''' is empty or Reload is True; otherwise it changes nothing and returns 0.
    ''' </summary>
    Private Function LoadViewColData(Optional ByVal Reload As Boolean = False) As Integer
        Dim intRet As Integer = -99
        Try
            If (dgvViewCol.Rows.Count = 0 Or Reload) Then
                ' While this flag is set, SetViewColPropsValue ignores the selection changes
                ' raised as the table is cleared and refilled.
                mblnIsViewColGridLoading = True
                Dim oData As RefData_DS.vViewColumnDataTable
                oData = RefData_DS.vViewColumn
                ' Keeps the ID of the selected column before Clear detaches its row, so the same
                ' column can be reselected afterwards; for example, if column 7 was selected, the
                ' loop below looks for the grid row whose first cell reads "7".
                Dim intSelectedColId As Integer = -1
                If mdrSelectedViewColGridRow IsNot Nothing Then
                    intSelectedColId = mdrSelectedViewColGridRow.ID
                End If
                oData.Clear()
                If mdrSelectedViewGridRow IsNot Nothing Then
                    ' Keeps only this view's columns, ordered by SortOrder; CurrentRows leaves out
                    ' deleted rows. When no view is selected, vViewColumn stays empty.
                    Using oDataView As DataView = New DataView(RefData_DS.tViewColumn, "View_ID =" & mdrSelectedViewGridRow.ID.ToString, "SortOrder", DataViewRowState.CurrentRows)
                        If oDataView IsNot Nothing Then
                            oData.Merge(oDataView.ToTable)
                        End If
                    End Using
                End If

                oData = Nothing
                dgvViewCol.Refresh()
                ' The flag must be cleared before the SetViewColPropsValue call below, or that
                ' call would skip its work.
                mblnIsViewColGridLoading = False

                If dgvViewCol.Rows.Count > 0 Then
                    dgvViewCol.ClearSelection()
                    ' mdrSelectedViewColGridRow still holds the row that was selected before the
                    ' reload; when there is none, the first row is taken.
                    If mdrSelectedViewColGridRow Is Nothing Then
                        dgvViewCol.Rows(0).Selected = True

                        dgvViewCol.CurrentCell = dgvViewCol.Rows(0).Cells(0)
                    Else
                        Dim sRowId As Integer = -1
                        Dim oRow As DataGridViewRow
                        For Each oRow In dgvViewCol.Rows
                            ' Assumes the first cell of each grid row holds the column ID and
                            ' compares it as text with the remembered ID.
                            If oRow.Cells(0).Value.ToString.Equals(intSelectedColId.ToString) Then
                                sRowId = oRow.Index
                                Exit For
                            End If
                        Next

                        If sRowId >= 0 Then
                            dgvViewCol.Rows(sRowId).Selected = True
                            dgvViewCol.CurrentCell = dgvViewCol.Rows(sRowId).Cells(0)
                        Else
                            dgvViewCol.Rows(0).Selected = True
                            dgvViewCol.CurrentCell = dgvViewCol.Rows(0).Cells(0)
                        End If

                    End If

                    ' Re-reads the new selection so that mdrSelectedViewColGridRow, the detail
                    ' fields and edit mode match the reloaded grid.
                    SetViewColPropsValue(dgvViewCol)
                Else
                    ' With no rows in the grid, Nothing is rendered in place of a column.
                    RenderViewColValues(Nothing)
                End If

            End If

            intRet = 0
        Catch ex As Exception
            intRet = -999
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
        Return intRet
    End Function
    ''' <summary>
    ''' Switches the view property controls and toolbar in or out of edit mode. Delete and Edit also
    ''' depend on blnCanModifyView, which stays False when no view is selected or the view has ID 1.
    ''' OK is disabled while editing.
    ''' </summary>
    Private Sub SetViewEditMode(ByVal EditMode As Boolean)
        Try
            Dim blnCanModifyView As Boolean = False


            If mdrSelectedViewGridRow IsNot Nothing Then
                ' The view with ID 1 is treated as fixed: Edit and Delete are given False for it.
                blnCanModifyView = Not (mdrSelectedViewGridRow.ID = 1)

            End If

            SetEditMode_TextBox(EditMode, txtView_Name)
            SetEditMode_CheckBox(EditMode, chkView_IsActive)
            SetEditMode_TextBox(EditMode, txtView_SortOrder)

            tsbView_Add.Enabled = ModUtility.EnableAddToolstripButton(EditMode, True)
            tsbView_Delete.Enabled = ModUtility.EnableDeleteToolstripButton(EditMode, blnCanModifyView)

            tsbView_Edit.Enabled = ModUtility.EnableEditToolstripButton(EditMode, blnCanModifyView)
            tsbView_Cancel.Enabled = ModUtility.EnableCancelToolstripButton(EditMode, True)
            tsbView_Refresh.Enabled = ModUtility.EnableRefreshToolstripButton(EditMode, True)

            SetEditMode_DataGridView(EditMode, dgvView)
            ' The focus timer runs only while the view is in edit mode.
            tmrSetViewFocus.Enabled = EditMode

            btnOK.Enabled = Not EditMode

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub
    ''' <summary>
    ''' Switches the column detail controls and toolbar in or out of edit mode. AttributeName,
    ''' Property, PropertyID and DataType are always set read-only whatever EditMode is; in edit
    ''' mode only the browse button and the property combo beside them are enabled.
    ''' </summary>
    Private Sub SetViewColEditMode(ByVal EditMode As Boolean)
        Try

            SetEditMode_TextBox(EditMode, txtViewCol_DisplayLabel)
            SetEditMode_TextBox(False, txtViewCol_AttributeName)
            btnAttributeName_Browse.Enabled = EditMode

            SetEditMode_TextBox(False, txtViewCol_Property)
            SetEditMode_TextBox(False, txtViewCol_PropertyID)
            SetEditMode_ComboBox2(EditMode, cmbViewCol_PropertyID)

            SetEditMode_TextBox(False, txtViewCol_DataType)
            SetEditMode_TextBox(EditMode, txtViewCol_LowLimitValue)
            SetEditMode_TextBox(EditMode, txtViewCol_HighLimitValue)
            SetEditMode_TextBox(EditMode, txtViewCol_MaxLength)
            SetEditMode_TextBox(EditMode, txtViewCol_DefaultValue)

            SetEditMode_TextBox(EditMode, txtViewCol_SortOrder)

            tsbViewCol_Add.Enabled = ModUtility.EnableAddToolstripButton(EditMode, True)
            tsbViewCol_Delete.Enabled = ModUtility.EnableDeleteToolstripButton(EditMode, True)
            tsbViewCol_Edit.Enabled = ModUtility.EnableEditToolstripButton(EditMode, True)
            tsbViewCOl_Cancel.Enabled = ModUtility.EnableCancelToolstripButton(EditMode, True)
            tsbViewCol_Refresh.Enabled = ModUtility.EnableRefreshToolstripButton(EditMode, True)

            SetEditMode_DataGridView(EditMode, dgvViewCol)
            ' The view grid is switched along with the column grid, so the view list follows the
            ' column's edit state.
            SetEditMode_DataGridView(EditMode, dgvView)

            tmrSetViewFocus.Enabled = EditMode

            btnOK.Enabled = Not EditMode
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub
    ''' <summary>
    ''' Enables or disables the view Save button.
    ''' </summary>
    Private Sub EnableViewSaveButton(ByVal Action As Boolean)
        Try

            tsbView_Save.Enabled = Action
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub
    ''' <summary>
    ''' Enables or disables the column Save button.
    ''' </summary>
    Private Sub EnableViewColSaveButton(ByVal Action As Boolean)
        Try

            tsbViewCol_Save.Enabled = Action
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub
    ''' <summary>
    ''' Asks whether to keep unsaved view edits; DefaultButton2 makes No the default. Yes saves
    ''' through SaveViewData. No drops the dirty flag and re-renders from the grid's current
    ''' selection, which also leaves edit mode.
    ''' </summary>
    Private Sub AskToSaveViewData()
        Try

            Dim sMsg1 As String = Translate4Display(TRANSLATE_CONTEXT, "MsgBox", "Do you want to save the changes you have made?")
            Dim sMsg2 As String = Translate4Display(TRANSLATE_CONTEXT, "MsgBox", "Please confirm.")

            Dim sTitle As String = Translate4Display(TRANSLATE_CONTEXT, "MsgBox", "Save")
            If MsgBox(sMsg1 & vbCrLf & vbCrLf & sMsg2, MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, sTitle) = MsgBoxResult.Yes Then
                SaveViewData()
            Else
                mblnIsViewDirtyRow = False
                EnableViewSaveButton(mblnIsViewDirtyRow)
                SetViewPropsValue(dgvView)
            End If

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub
    ''' <summary>
    ''' Asks the same question for column edits, with SaveViewColData on Yes and the column grid
    ''' re-read on No.
    ''' </summary>
    Private Sub AskToSaveViewColData()
        Try

            Dim sMsg1 As String = Translate4Display(TRANSLATE_CONTEXT, "MsgBox", "Do you want to save the changes you have made?")
            Dim sMsg2 As String = Translate4Display(TRANSLATE_CONTEXT, "MsgBox", "Please confirm.")

            Dim sTitle As String = Translate4Display(TRANSLATE_CONTEXT, "MsgBox", "Save")
            If MsgBox(sMsg1 & vbCrLf & vbCrLf & sMsg2, MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, sTitle) = MsgBoxResult.Yes Then
                SaveViewColData()
            Else
                mblnIsViewColDirtyRow = False
                EnableViewColSaveButton(mblnIsViewColDirtyRow)
                SetViewColPropsValue(dgvViewCol)
            End If

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub
    ''' <summary>
    ''' Saves the view fields on the form. When no row is selected, a new tView row is created and
    ''' flagged as new. New rows are added to tView and existing rows are merged. The flags are then
    ''' reset and the main data is reloaded.
    ''' </summary>
    Private Function SaveViewData() As Integer
        Dim intRet As Integer = -99
        Try
            If mdrSelectedViewGridRow Is Nothing Then
                mdrSelectedViewGridRow = RefData_DS.tView.NewtViewRow
                mblnIsViewNewRow = True
            End If
            If mdrSelectedViewGridRow IsNot Nothing Then
                Call GetViewPropsValue(mdrSelectedViewGridRow)
                ' Suppresses SetViewPropsValue while adding or merging the row changes the bound
                ' table.
                mblnIsViewGridLoading = True
                If mblnIsViewNewRow Then
                    RefData_DS.tView.AddtViewRow(mdrSelectedViewGridRow)
                Else
                    RefData_DS.tView.Merge(mdrSelectedViewGridRow.Table)
                End If
                mblnIsViewGridLoading = False
                intRet = 0
                mblnIsViewNewRow = False
                mblnIsViewDirtyRow = False
                Call EnableViewSaveButton(mblnIsViewDirtyRow)
                mblnIsViewEditMode = False
                Call SetViewEditMode(mblnIsViewEditMode)
                If intRet = 0 Then
                    ' Reloads the view list so the grid shows the saved row.
                    LoadMainData(True)

                End If

            End If

        Catch ex As Exception
            intRet = -999
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
        Return intRet
    End Function
    ''' <summary>
    ''' Saves the column fields on the form, but only when IsValidValue passes; otherwise it returns
    ''' -99 and leaves every flag as it was. The row is added to or merged into vViewColumn and then
    ''' pushed into tViewColumn.
    ''' </summary>
    Private Function SaveViewColData() As Integer
        Dim intRet As Integer = -99
        Try
            If IsValidValue() Then
                If mdrSelectedViewColGridRow Is Nothing Then
                    mdrSelectedViewColGridRow = RefData_DS.vViewColumn.NewvViewColumnRow
                    mblnIsViewColNewRow = True
                End If
                If mdrSelectedViewColGridRow IsNot Nothing Then
                    Call GetViewColPropsValue(mdrSelectedViewColGridRow)
                    mblnIsViewColGridLoading = True
                    If mblnIsViewColNewRow Then
                        RefData_DS.vViewColumn.AddvViewColumnRow(mdrSelectedViewColGridRow)
                    Else
                        RefData_DS.vViewColumn.Merge(mdrSelectedViewColGridRow.Table)
                    End If

                    ' Copies the working table into the master tViewColumn. LoadViewColData(True)
                    ' below rebuilds vViewColumn from tViewColumn, so without this merge the saved
                    ' column would be lost on reload.
                    RefData_DS.tViewColumn.Merge(RefData_DS.vViewColumn)
                    mblnIsViewColGridLoading = False
                    intRet = 0
                    mblnIsViewColNewRow = False

                    mblnIsViewColDirtyRow = False
                    Call EnableViewColSaveButton(mblnIsViewColDirtyRow)
                    mblnIsViewColEditMode = False
                    Call SetViewColEditMode(mblnIsViewColEditMode)

                    If intRet = 0 Then
                        LoadViewColData(True)
                    End If
                End If

            End If
        Catch ex As Exception
            intRet = -999
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
        Return intRet
    End Function
    ''' <summary>
    ''' Handles a change of view selection; it does nothing while mblnIsViewGridLoading is set. It
    ''' takes the first selected row, or the row of the first selected cell, resolves its bound
    ''' DataRow, and then renders properties or reloads columns depending on the open tab.
    ''' </summary>
    Private Sub SetViewPropsValue(ByRef Grid As DataGridView)
        Try

            If Not mblnIsViewGridLoading Then
                Dim dr As DataGridViewRow = Nothing
                ' Cleared first, so an empty selection leaves no view selected and Delete and Edit
                ' end up disabled.
                mdrSelectedViewGridRow = Nothing

                If Grid.SelectedRows.Count > 0 Then
                    dr = Grid.SelectedRows(0)
                ElseIf Grid.SelectedCells.Count > 0 Then
                    dr = Grid.Rows(Grid.SelectedCells(0).RowIndex)
                End If

                If dr IsNot Nothing Then
                    mintLastSelectedViewRowIndex = dr.Index

                    ' Relies on the grid being data-bound, so each grid row's DataBoundItem is a
                    ' DataRowView.
                    Dim oDataRow As DataRow = CType(dr.DataBoundItem, DataRowView).Row
                    If oDataRow IsNot Nothing Then
                        mdrSelectedViewGridRow = oDataRow
                    End If
                End If

                If mdrSelectedViewGridRow Is Nothing Then
                    tsbView_Delete.Enabled = False
                    tsbView_Edit.Enabled = False
                Else
                    ' Selecting the view with ID 1 always moves the user to the properties tab.
                    If mdrSelectedViewGridRow.ID = 1 Then
                        If Not tabMain.SelectedTab Is tbpProp Then
                            tabMain.SelectedTab = tbpProp
                        End If

                    End If
                End If

                If tabMain.SelectedTab Is tbpProp Then
                    RenderViewValues(mdrSelectedViewGridRow)
                ElseIf tabMain.SelectedTab Is tbpColumnDef Then
                    LoadViewColData(True)
                End If

                ' Any change of selection ends view edit mode.
                mblnIsViewEditMode = False
                Call SetViewEditMode(mblnIsViewEditMode)
            End If

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub
    ''' <summary>
    ''' Handles a change of column selection in the same way as SetViewPropsValue and does nothing
    ''' while mblnIsViewColGridLoading is set. It always renders the column and ends column edit
    ''' mode, with no tab or ID checks.
    ''' </summary>
    Private Sub SetViewColPropsValue(ByRef Grid As DataGridView)
        Try

            If Not mblnIsViewColGridLoading Then

                Dim dr As DataGridViewRow = Nothing
                mdrSelectedViewColGridRow = Nothing

                If Grid.SelectedRows.Count > 0 Then
                    dr = Grid.SelectedRows(0)
                ElseIf Grid.SelectedCells.Count > 0 Then
                    dr = Grid.Rows(Grid.SelectedCells(0).RowIndex)
                End If

                If dr IsNot Nothing Then
                    mintLastSelectedViewColRowIndex = dr.Index

                    Dim oDataRow As DataRow = CType(dr.DataBoundItem, DataRowView).Row
                    If oDataRow IsNot Nothing Then
                        mdrSelectedViewColGridRow = oDataRow
                    End If
                End If

                RenderViewColValues(mdrSelectedViewColGridRow)

                mblnIsViewColEditMode = False
                Call SetViewColEditMode(mblnIsViewColEditMode)
            End If

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub
    ''' <summary>
    ''' Copies the view form fields into the given row. ID and SortOrder are parsed with
    ''' ModUtility.GetInt.
    ''' </summary>
    Private Sub GetViewPropsValue(ByRef dr As RefData_DS.tViewRow)
        Try
            If dr IsNot Nothing Then

                With dr
                    .ID = ModUtility.GetInt(txtView_ID.Text, 0, 0)
                    .Name = txtView_Name.Text
                    .IsActive = chkView_IsActive.Checked
                    .SortOrder = ModUtility.GetInt(txtView_SortOrder.Text, 0, 0)
                End With
            End If
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub
    ''' <summary>
    ''' Copies the column form fields into the given row, parsing the numeric ones with
    ''' ModUtility.GetInt.
    ''' </summary>
    Private Sub GetViewColPropsValue(ByRef dr As RefData_DS.vViewColumnRow)
        Try
            If dr IsNot Nothing Then


                With dr
                    .ID = ModUtility.GetInt(txtViewCol_ID.Text, 0, 0)

                    .DisplayLabel = txtViewCol_DisplayLabel.Text
                    .AttributeName = txtViewCol_AttributeName.Text
                    .PropertyID = ModUtility.GetInt(txtViewCol_PropertyID.Text, 0, 0)
                    .PropertyDisplayName = txtViewCol_Property.Text
                    .DataType = txtViewCol_DataType.Text
                    .LowLimitValue = txtViewCol_LowLimitValue.Text
                    .HighLimitValue = txtViewCol_HighLimitValue.Text
                    .MaxLength = ModUtility.GetInt(txtViewCol_MaxLength.Text, 0, 0)
                    .DefaultValue = txtViewCol_DefaultValue.Text

                    .SortOrder = ModUtility.GetInt(txtViewCol_SortOrder.Text, 0, 0)

                    ' The object fields are overwritten only when an object has been chosen;
                    ' otherwise the row keeps its current object values.
                    If _selectedObjectInfo IsNot Nothing Then
                        .ObjectReference = _selectedObjectInfo.ObjectReference
                        .ObjectName = _selectedObjectInfo.ObjectName
                        .ObjectDescription = _selectedObjectInfo.ObjectDescription
                        .ObjectInstance = _selectedObjectInfo.ObjectInstance
                        .ObjectType_ID = _selectedObjectInfo.ObjectType_ID
                    End If

                    .PropertyEnumSet_ID = ModUtility.GetInt(txtViewCol_PropertyEnumSet_ID.Text, 0, 0)

                End With
            End If
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub
    ''' <summary>
    ''' Starts a new view. It opens the properties tab, stores the current selection index and
    ''' builds a detached tView row, which is added to the table only when SaveViewData sees
    ''' mblnIsViewNewRow.
    ''' </summary>
    Private Function AddView() As Integer
        Dim intRet As Integer = -99
        Try
            If Not tabMain.SelectedTab Is tbpProp Then
                tabMain.SelectedTab = tbpProp
            End If
            mintLastSelectedViewRowIndex = ModUtility.GetSelectedRowIndex(dgvView)

            dgvView.ClearSelection()
            mblnIsViewNewRow = True

            mdrSelectedViewGridRow = RefData_DS.tView.NewtViewRow
            If mdrSelectedViewGridRow IsNot Nothing Then
                Dim i As Integer = 0
                If RefData_DS.tView.Rows.Count > 0 Then
                    Dim oDv As DataView = Nothing
                    oDv = New DataView(RefData_DS.tView, "", "ID DESC", DataViewRowState.CurrentRows)
                    If oDv IsNot Nothing Then
                        ' The view is sorted by ID descending, so row 0 holds the highest current
                        ' ID; with IDs 1, 2 and 5 the new view gets ID 6 and SortOrder 6, and an
                        ' empty table gives 1.
                        i = CInt(oDv(0).Item("ID").ToString)
                        oDv = Nothing
                    End If

                End If
                i = i + 1
                With mdrSelectedViewGridRow
                    .ID = i
                    .Name = "New View"
                    .IsActive = True
                    .SortOrder = i
                End With

                RenderViewValues(mdrSelectedViewGridRow)

                Call SetViewDataRowAsDirty()

            End If
            mblnIsViewEditMode = True
            Call SetViewEditMode(mblnIsViewEditMode)

            intRet = 0

        Catch ex As Exception
            intRet = -999
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
        Return intRet
    End Function
    ''' <summary>
    ''' Starts a new column for the selected view as a detached vViewColumn row. It needs a selected
    ''' view: with none, reading its ID throws, and the catch returns -999.
    ''' </summary>
    Private Function AddViewCol() As Integer
        Dim intRet As Integer = -99
        Try

            mintLastSelectedViewColRowIndex = ModUtility.GetSelectedRowIndex(dgvViewCol)

            dgvViewCol.ClearSelection()
            mblnIsViewColNewRow = True

            mdrSelectedViewColGridRow = RefData_DS.vViewColumn.NewvViewColumnRow
            If mdrSelectedViewColGridRow IsNot Nothing Then
                Dim i As Integer = 0
                If RefData_DS.tViewColumn.Rows.Count > 0 Then
                    Dim oDv As DataView = Nothing
                    oDv = New DataView(RefData_DS.tViewColumn, "", "ID DESC", DataViewRowState.CurrentRows)
                    If oDv IsNot Nothing Then
                        ' The highest ID comes from tViewColumn across all views, not from
                        ' vViewColumn; if this view has columns 3 and 4 and another view has
                        ' column 9, the new column gets ID 10.
                        i = CInt(oDv(0).Item("ID").ToString)
                        oDv = Nothing
                    End If

                End If
                i = i + 1
                With mdrSelectedViewColGridRow
                    .ID = i
                    .View_ID = mdrSelectedViewGridRow.ID
                    .DisplayLabel = "New Display Label"
                    .AttributeName = ""
                    .ObjectReference = ""

                    .DataType = ""
                    .SortOrder = i
                End With

                RenderViewColValues(mdrSelectedViewColGridRow)

                Call SetViewColDataRowAsDirty()
                ' Save stays disabled right after the row is marked dirty, whatever
                ' SetViewColDataRowAsDirty set.
                tsbViewCol_Save.Enabled = False
            End If
            mblnIsViewColEditMode = True
            Call SetViewColEditMode(mblnIsViewColEditMode)

            intRet = 0

        Catch ex As Exception
            intRet = -999
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
        Return intRet
    End Function
    ''' <summary>
    ''' Deletes the views selected in dgvView after confirmation. The dr argument is only checked
    ''' for Nothing; which views are deleted is decided by the grid selection. Each deleted view's
    ''' columns in tViewColumn are removed as well. Returns 0 also when the user answers No.
    ''' </summary>
    Private Function DeleteView(ByRef dr As RefData_DS.tViewRow) As Integer
        Dim intRet As Integer
        Try
            intRet = -99

            Dim sTitle As String = Translate4Display(TRANSLATE_CONTEXT, "MsgBox", "Delete")
            Dim sMsg1 As String = Translate4Display(TRANSLATE_CONTEXT, "MsgBox", "Do you want to delete the selected view(s) definition? Please, confirm.")

            Dim sMsg2 As String = Translate4Display(TRANSLATE_CONTEXT, "MsgBox", "(Be aware, if you press the button [Yes] the view(s) definition will be removed. This operation cannot be undone)")

            If ModUtility.ShowDeleteMsgBox(sTitle, sMsg1, sMsg2) = System.Windows.Forms.DialogResult.Yes Then
                Dim iView_ID As Integer = 0
                Dim iViewCol_ID As Integer = 0

                If dr IsNot Nothing Then


                    ' Turns each selected cell into a selected row, so a cell-only selection still
                    ' reaches the row loop below.
                    If dgvView.SelectedCells.Count > 0 Then
                        Dim oDataGridViewCell As DataGridViewCell
                        For Each oDataGridViewCell In dgvView.SelectedCells
                            dgvView.Rows(oDataGridViewCell.RowIndex).Selected = True
                        Next

                    End If
                    If dgvView.SelectedRows.Count > 0 Then
                        Dim oSelectedViewData As DataGridViewRow
                        For Each oSelectedViewData In dgvView.SelectedRows
                            iView_ID = ModUtility.GetInt(oSelectedViewData.Cells(0).Value.ToString, 0, 0)
                            ' IDs of 1 or less are skipped, so view 1 is never deleted.
                            If iView_ID > 1 Then
                                RefData_DS.tView.RemovetViewRow(RefData_DS.tView.FindByID(iView_ID))
                                'remove the ViewColumnData for this View_ID
                                Dim oDataView As DataView = New DataView(RefData_DS.tViewColumn, "View_ID =" & iView_ID.ToString, "SortOrder", DataViewRowState.CurrentRows)

                                ' The DataView holds this view's current columns; each one is
                                ' located by ID and removed from tViewColumn.
                                If oDataView IsNot Nothing Then
                                    For Each drxDv As DataRowView In oDataView
                                        iViewCol_ID = ModUtility.GetInt(drxDv.Item("ID"), 0, 0)
                                        RefData_DS.tViewColumn.RemovetViewColumnRow(RefData_DS.tViewColumn.FindByID(iViewCol_ID))
                                    Next
                                    ' Commits the column removals so the removed rows leave the
                                    ' table itself and not only the view.
                                    RefData_DS.tViewColumn.AcceptChanges()

                                    oDataView = Nothing
                                End If

                            End If

                        Next
                        RefData_DS.tView.AcceptChanges()


                    End If


                    ' Commits every pending change in the dataset before the view list is
                    ' reloaded.
                    RefData_DS.AcceptChanges()

                    LoadMainData(True)

                End If

            End If


            intRet = 0
        Catch ex As Exception
            intRet = -999
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try

        Return intRet
    End Function
#End Region

End Class
