' Event handlers and helpers for a form that edits view definitions in one grid and their columns
' in a second grid, with detail fields under each grid. Field changes mark the current row dirty
' and enable Save. Selection changes, tab changes, Cancel and form closing ask whether to save
' dirty data before other values are shown. Loading flags, set while values are written into the
' controls by code, keep those writes from counting as user edits. Edit-mode flags block tab
' switching. Deletes, XML export and both imports act on the in-memory RefData_DS, and only the OK
' button writes it out through ModUtility.SaveRefDataDS.
Option Explicit On
Option Infer Off

Partial Public Class FrmViewDefinition
    Inherits System.Windows.Forms.Form

#Region "Private sub/function"

    '------------------------------------------------------------------------------------------
    ' Name: DeleteViewCol
    ' Aim:  function that delete a row of 'vViewColumn'.
    '------------------------------------------------------------------------------------------
    Private Function DeleteViewCol(ByRef dr As RefData_DS.vViewColumnRow) As Integer
        '>>> ERRORS -999
        Dim RetVal As Integer                   ' Returns 0 (all done) or error number.
        ' Title, message and note text for the delete confirmation dialog, each passed through
        ' ModL10n.Translate4Display.
        Dim aPrpt As String, aMsg As String     '
        Dim aNote As String                     '
        ' Holds the ID read from the first cell of each selected grid row; the same ID is used to
        ' find the row in both column tables.
        Dim lngRow As Integer                   ' Row definition ID.

        ' The passed row only gates the delete: the rows actually removed come from the grid
        ' selection. The confirmation dialog is shown before dr is checked, so when dr is Nothing
        ' the user can answer Yes and nothing is removed.
        Try
            '>>> INITIALIZE ERROR CODE
            RetVal = -99

            ' Ask user if he/she wants to delete the definition.
            aPrpt = ModL10n.Translate4Display(TRANSLATE_CONTEXT, "MsgBox", "Delete")
            aMsg = ModL10n.Translate4Display(TRANSLATE_CONTEXT, "MsgBox", "Do you want to delete the selected column(s) definition? Please, confirm.")
            aNote = ModL10n.Translate4Display(TRANSLATE_CONTEXT, "MsgBox", "(Be aware, if you press the button [Yes] the column(s) definition will be removed. This operation cannot be undone)")
            ' Only a Yes answer deletes; any other dialog result leaves the data untouched and
            ' still returns 0.
            If ModUtility.ShowDeleteMsgBox(aPrpt, aMsg, aNote) = Windows.Forms.DialogResult.Yes Then

                lngRow = 0

                ' Delete the definition.
                If dr IsNot Nothing Then
                    ' Promotes every selected cell to a fully selected row, so a user who clicked
                    ' single cells still gets those rows deleted. Example: cells selected in rows
                    ' 2 and 5 make both rows selected, and the loop below removes both IDs.
                    If dgvViewCol.SelectedCells.Count > 0 Then
                        For Each xCell As DataGridViewCell In dgvViewCol.SelectedCells
                            dgvViewCol.Rows(xCell.RowIndex).Selected = True
                        Next
                    End If

                    ' Delete the row from 'dgvViewCol'.
                    If dgvViewCol.SelectedRows.Count > 0 Then
                        For Each xRow As DataGridViewRow In dgvViewCol.SelectedRows
                            ' The first grid cell must hold the ID. If that cell's Value is
                            ' Nothing, ToString raises an exception, which the Catch turns into
                            ' -999.
                            lngRow = ModUtility.GetInt(xRow.Cells(0).Value.ToString, 0, 0)
                            ' The same ID is removed from both vViewColumn and tViewColumn in
                            ' RefData_DS, so the two tables keep the same set of IDs. The removal
                            ' stays in memory until BtnOK_Click saves the dataset.
                            RefData_DS.vViewColumn.RemovevViewColumnRow(RefData_DS.vViewColumn.FindByID(lngRow))
                            RefData_DS.tViewColumn.RemovetViewColumnRow(RefData_DS.tViewColumn.FindByID(lngRow))
                        Next
                    End If

                    ' Reload data in DataGridView.
                    LoadViewColData(True)
                End If
            End If

            ' Set whether or not anything was deleted: declining the dialog or passing Nothing
            ' also yields 0, so 0 only means no exception was raised.
            RetVal = 0

        Catch ex As Exception
            ' Any exception, including one from the row lookups or removals, returns -999 after
            ' ErrHnd is given the class and method names.
            RetVal = -999
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

        ' Return error code.
        Return RetVal
    End Function

    '------------------------------------------------------------------------------------------
    ' Name: SetViewDataRowAsDirty
    ' Aim:  sub that enable button [Save] for any user data input change.
    '------------------------------------------------------------------------------------------
    Private Sub SetViewDataRowAsDirty()
        Try
            ' Control values written by code raise the same change events as typing. Example:
            ' RenderViewValues sets txtView_Name.Text, which fires ViewValue_Manually_Changed and
            ' then this Sub, but mblnIsViewPropsLoading is True at that moment, so the row is not
            ' marked dirty.
            If Not mblnIsViewPropsLoading And Not mblnIsViewGridLoading Then
                ' Once set, the flag is not cleared here. CancelView, the grid and tab selection
                ' handlers and FormClosing read it to decide whether to call AskToSaveViewData.
                mblnIsViewDirtyRow = True
                EnableViewSaveButton(mblnIsViewDirtyRow)
            End If


        Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------
    ' Name: SetViewColDataRowAsDirty
    ' Aim:  sub that enable button [Save] for any user data input change.
    '------------------------------------------------------------------------------------------
    Private Sub SetViewColDataRowAsDirty()
        Try
            ' Column edits have a third guard, for the object-property combo loading, so filling
            ' that combo by code does not mark the column row dirty either.
            If Not mblnIsViewColPropsLoading And Not mblnIsViewColGridLoading And Not mblnIsViewColObjPropertyComboLoading Then
                ' Read by CancelViewCol, DgvViewCol_SelectionChanged and FormClosing to decide
                ' whether to ask about saving column data.
                mblnIsViewColDirtyRow = True
                EnableViewColSaveButton(mblnIsViewColDirtyRow)
            End If

        Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------
    ' Name: RenderViewValues
    ' Aim:  sub that load data from data grid view to controls.
    '------------------------------------------------------------------------------------------
    Private Sub RenderViewValues(Optional ByVal dr As RefData_DS.tViewRow = Nothing)
        Try
            ' With no row given, a new row from NewtViewRow supplies the values shown. NewtViewRow
            ' does not add the row to the tView table.
            If dr Is Nothing Then dr = RefData_DS.tView.NewtViewRow

            If dr IsNot Nothing Then
                ' Must be True before any control is written and False after the last one, so the
                ' TextChanged and CheckedChanged events raised by these writes are ignored by
                ' SetViewDataRowAsDirty.
                mblnIsViewPropsLoading = True

                With dr
                    ' Numeric fields are shown with ToString; Name goes in as text and IsActive
                    ' drives the check box.
                    txtView_ID.Text = .ID.ToString
                    txtView_Name.Text = .Name
                    chkView_IsActive.Checked = .IsActive
                    txtView_SortOrder.Text = .SortOrder.ToString
                End With

                ' From here on, edits to these controls mark the view row dirty again.
                mblnIsViewPropsLoading = False
            End If
        Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------
    ' Name: RenderViewColValues
    ' Aim:  sub that load data from data grid view to controls.
    '------------------------------------------------------------------------------------------
    Private Sub RenderViewColValues(Optional ByVal dr As RefData_DS.vViewColumnRow = Nothing)
        Try
            ' Same default as RenderViewValues: a new, unattached vViewColumn row fills the fields
            ' when no row is passed.
            If dr Is Nothing Then dr = RefData_DS.vViewColumn.NewvViewColumnRow

            If dr IsNot Nothing Then
                ' Guards SetViewColDataRowAsDirty while the fields below are filled by code.
                mblnIsViewColPropsLoading = True

                With dr
                    txtViewCol_ID.Text = .ID.ToString
                    txtViewCol_DisplayLabel.Text = .DisplayLabel
                    txtViewCol_AttributeName.Text = .AttributeName
                    txtViewCol_Property.Text = .PropertyDisplayName
                    ' PropertyID, DataType, ID and PropertyEnumSet_ID are shown here but have no
                    ' entry in ViewColValue_Manually_Changed's Handles list, so changing them
                    ' never marks the column row dirty.
                    txtViewCol_PropertyID.Text = .PropertyID.ToString
                    txtViewCol_DataType.Text = .DataType
                    ' The low and high limits and the default value go in as text;
                    ' ViewColValue_Manually_Changed clears ErrorProvider marks on these three
                    ' boxes when they change.
                    txtViewCol_LowLimitValue.Text = .LowLimitValue
                    txtViewCol_HighLimitValue.Text = .HighLimitValue
                    txtViewCol_MaxLength.Text = .MaxLength.ToString
                    txtViewCol_DefaultValue.Text = .DefaultValue
                    txtViewCol_SortOrder.Text = .SortOrder.ToString
                    txtViewCol_PropertyEnumSet_ID.Text = .PropertyEnumSet_ID.ToString
                End With

                ' Cleared only on the normal path; from here on, user edits mark the column row
                ' dirty.
                mblnIsViewColPropsLoading = False
            End If
        Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------
    ' Name: CancelView
    ' Aim:  cancel edit view data.
    '------------------------------------------------------------------------------------------
    Private Function CancelView() As Integer
        '>>> ERRORS: -999
        Dim RetVal As Integer       ' Returns 0 (all done) or error number.

        Try
            '>>> INITIALIZE ERROR CODE
            RetVal = -99

            ' With unsaved changes, the choice is left to AskToSaveViewData. Otherwise
            ' SetViewPropsValue is called again with dgvView, so the fields follow the grid's
            ' current row.
            If mblnIsViewDirtyRow Then
                AskToSaveViewData()
            Else
                SetViewPropsValue(dgvView)
            End If

            ' Edit mode is turned off in both branches. This also lets TabMain_Selecting allow tab
            ' changes again, once the column edit mode is off as well.
            mblnIsViewEditMode = False
            SetViewEditMode(mblnIsViewEditMode)

            '>>> ALL RIGHT
            RetVal = 0
        Catch ex As Exception
            ' Any exception gives -999; the click handler that calls this method does not read the
            ' code.
            RetVal = -999
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

        ' Return error code.
        Return RetVal
    End Function

    '------------------------------------------------------------------------------------------
    ' Name: CancelViewCol
    ' Aim:  cancel edit  view column data.
    '------------------------------------------------------------------------------------------
    Private Function CancelViewCol() As Integer
        '>>> ERRORS: -999
        Dim RetVal As Integer       ' Returns 0 (all done) or error number.

        Try
            '>>> INITIALIZE ERROR CODE
            RetVal = -99

            ' Same steps as CancelView, applied to the column grid and its dirty flag.
            If mblnIsViewColDirtyRow Then
                AskToSaveViewColData()
            Else
                SetViewColPropsValue(dgvViewCol)
            End If

            ' Leaving column edit mode is one of the two conditions TabMain_Selecting checks
            ' before it allows a tab change.
            mblnIsViewColEditMode = False
            SetViewColEditMode(mblnIsViewColEditMode)

            '>>> ALL RIGHT
            RetVal = 0
        Catch ex As Exception
            RetVal = -999
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

        ' Return error code.
        Return RetVal
    End Function

    '------------------------------------------------------------------------------------------
    ' Name: SetControlTabIndex
    ' Aim:  function that set controls tab index.
    '------------------------------------------------------------------------------------------
    Private Sub SetControlTabIndex()
        Try
            ' Each control gets the next number, in on-screen tab order. Example: tsViewGrid 1,
            ' dgvView 2, tbpColumnDef 3, txtView_Name 4, through txtViewCol_SortOrder 19, btnOK 20
            ' and btnCancel 21. TabIndex is compared only among controls with the same parent, so
            ' the running count orders siblings within each container.
            Dim intTabIndex As Integer = 0

            ' Tab: View
            intTabIndex = intTabIndex + 1
            ' To insert a control, add another increment and assignment at its place; every later
            ' control shifts up by one.
            tsViewGrid.TabIndex = intTabIndex
            intTabIndex = intTabIndex + 1
            dgvView.TabIndex = intTabIndex
            intTabIndex = intTabIndex + 1
            tbpColumnDef.TabIndex = intTabIndex
            intTabIndex = intTabIndex + 1
            txtView_Name.TabIndex = intTabIndex
            intTabIndex = intTabIndex + 1
            chkView_IsActive.TabIndex = intTabIndex
            intTabIndex = intTabIndex + 1
            txtView_SortOrder.TabIndex = intTabIndex

            ' Tab: View column
            intTabIndex = intTabIndex + 1
            ' Placed after the view fields, so tab order reaches this page after the view's own
            ' detail fields.
            tbpProp.TabIndex = intTabIndex
            intTabIndex = intTabIndex + 1
            tsViewCol.TabIndex = intTabIndex
            intTabIndex = intTabIndex + 1
            dgvViewCol.TabIndex = intTabIndex
            intTabIndex = intTabIndex + 1
            ' The ID text boxes and txtViewCol_PropertyEnumSet_ID get no TabIndex here and keep
            ' their designer value.
            txtViewCol_DisplayLabel.TabIndex = intTabIndex
            intTabIndex = intTabIndex + 1
            txtViewCol_AttributeName.TabIndex = intTabIndex
            intTabIndex = intTabIndex + 1
            txtViewCol_Property.TabIndex = intTabIndex
            intTabIndex = intTabIndex + 1
            txtViewCol_PropertyID.TabIndex = intTabIndex
            intTabIndex = intTabIndex + 1
            txtViewCol_DataType.TabIndex = intTabIndex
            intTabIndex = intTabIndex + 1
            txtViewCol_LowLimitValue.TabIndex = intTabIndex
            intTabIndex = intTabIndex + 1
            txtViewCol_HighLimitValue.TabIndex = intTabIndex
            intTabIndex = intTabIndex + 1
            txtViewCol_MaxLength.TabIndex = intTabIndex
            intTabIndex = intTabIndex + 1
            txtViewCol_DefaultValue.TabIndex = intTabIndex
            intTabIndex = intTabIndex + 1
            txtViewCol_SortOrder.TabIndex = intTabIndex

            intTabIndex = intTabIndex + 1
            ' The dialog buttons come last in the sequence.
            btnOK.TabIndex = intTabIndex
            intTabIndex = intTabIndex + 1
            btnCancel.TabIndex = intTabIndex
        Catch ex As Exception
            ' An exception stops the numbering part way, and controls not yet reached keep their
            ' previous TabIndex.
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------
    ' Name: ExportViewDefinition
    ' Aim:  export current view definition into an XML file.
    '------------------------------------------------------------------------------------------
    Private Sub ExportViewDefinition()
        '
        Try
            ' The folder comes from the export path in pInitSettings or, when that is empty or
            ' Nothing, from pGlobalInfo.BlankExportPath.
            Dim strFolder As String = ""
            Dim strFileName As String = ""

            ' Get and validate the path where to save data.
            strFolder = If(String.IsNullOrEmpty(pInitSettings.ExportFolderPath), pGlobalInfo.BlankExportPath, pInitSettings.ExportFolderPath)

            ' A failure to create the folder is ignored; the save dialog still opens, and the user
            ' can pick another place.
            Try
                If Not IO.Directory.Exists(strFolder) Then IO.Directory.CreateDirectory(strFolder)
            Catch
            End Try

            ' The file name gets a yyyyMMdd_HHmmss timestamp, so each export suggested in a
            ' different second gets a different name, and names sort by time.
            strFileName = strFolder & "\Exp_CustomView_" & Format(DateTime.Now, "yyyyMMdd_HHmmss") & ".xml"

            ' Sets the SaveFileDialog.
            SaveFileDialog.Title = "Please enter or select the Custom View(s) export file."
            ' The dialog rejects paths whose folder does not exist; the filter shows only .xml
            ' files.
            SaveFileDialog.CheckPathExists = True
            SaveFileDialog.Filter = "Custom View(s) export file (.xml)|*.xml"
            SaveFileDialog.FilterIndex = 1

            ' Selects the file path as the Initial Directory for the SaveFileDialog.
            If strFileName.Length > 0 Then
                ' The built path is split into the start folder and a base name without extension;
                ' the extension comes from the filter.
                SaveFileDialog.InitialDirectory = IO.Path.GetDirectoryName(strFileName)
                SaveFileDialog.FileName = IO.Path.GetFileNameWithoutExtension(strFileName)
            Else
                SaveFileDialog.InitialDirectory = strFolder
            End If

            ' Only OK with a non-empty name continues; the user can replace the suggested name in
            ' the dialog.
            If SaveFileDialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                If SaveFileDialog.FileName.Length > 0 Then
                    strFileName = SaveFileDialog.FileName
                    ' The export reads from the dgvView grid, not from RefData_DS, and 0 is its
                    ' only success code; any other code gives the generic error message.
                    Select Case ExportCustomViewDefinitionData(dgvView, strFileName)
                        Case 0
                            MsgBox("Exporting process successfully completed.", MsgBoxStyle.Information, "Exporting Custom View(s) definition.")
                        Case Else
                            MsgBox("Unexpected error occurred during exporting process.", MsgBoxStyle.Exclamation, "Exporting Custom View(s) definition.")
                    End Select
                End If
            End If
        Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------
    ' Name: ImportViewDefinition
    ' Aim:  import view definition from XML files.
    '------------------------------------------------------------------------------------------
    Private Sub ImportViewDefinition()
        '
        Try
            ' Mirrors ExportViewDefinition, using the import path setting and
            ' pGlobalInfo.BlankImportPath as the fallback.
            Dim strFolder As String = ""
            Dim strFileName As String = ""

            ' Get and validate the path where to read data from.
            strFolder = If(String.IsNullOrEmpty(pInitSettings.ImportFolderPath), pGlobalInfo.BlankImportPath, pInitSettings.ImportFolderPath)

            ' Creation errors are ignored, as in the export; the dialog opens anyway.
            Try
                If Not IO.Directory.Exists(strFolder) Then IO.Directory.CreateDirectory(strFolder)
            Catch
            End Try

            ' The form's OpenFileDialog is also used by ImportCCTAttributeTemplate, so the file
            ' name and other properties are reset before each use.
            strFileName = ""

            ' Get the file path of the view file to import.
            OpenFileDialog.Title = "Please select a Custom View(s) export file."
            OpenFileDialog.Multiselect = False
            OpenFileDialog.Filter = "Custom View(s) export file (.xml)|*.xml"
            OpenFileDialog.FilterIndex = 1
            ' Only this import sets InitialDirectory, so ImportCCTAttributeTemplate, which does
            ' not set it, opens in whatever folder the dialog last held.
            OpenFileDialog.InitialDirectory = strFolder
            OpenFileDialog.FileName = strFileName

            ' Show the dialog and import the selected file.
            If OpenFileDialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                If OpenFileDialog.FileName.Length > 0 Then
                    strFileName = OpenFileDialog.FileName
                    ' The import writes into RefData_DS. 0 reloads the grids with LoadMainData so
                    ' the imported views appear; -1106 reports a file that is not a valid view
                    ' export; any other code gives the generic error message.
                    Select Case ImportCustomViewDefinitionData(RefData_DS, strFileName)
                        Case 0
                            ' The imported data is still in memory only; it is written out only
                            ' when the user presses OK.
                            LoadMainData(True)
                            MsgBox("Importing process successfully completed.", MsgBoxStyle.Information, "Importing Custom View(s) definition.")
                        Case -1106
                            MsgBox("The XML file you are importing IS NOT valid to import 'APLT Custom View'!", MsgBoxStyle.Exclamation, "Importing Custom View(s) definition.")
                        Case Else
                            MsgBox("Unexpected error occurred during importing process!", MsgBoxStyle.Exclamation, "Importing Custom View(s) definition.")
                    End Select
                End If
            End If
        Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------
    ' Name: ImportCCTAttributeTemplate
    ' Aim:  import CCT Attribute Template and transform it into a Custom View.
    '------------------------------------------------------------------------------------------
    Private Sub ImportCCTAttributeTemplate()
        '
        Try
            Dim strFileName As String = ""

            ' The file name is cleared so the dialog does not preselect the file from the last
            ' import.
            strFileName = ""

            ' Get the file path of the template file to import.
            OpenFileDialog.Title = "Please select a CCT Attribute Template file."
            OpenFileDialog.Multiselect = False
            OpenFileDialog.Filter = "CCT Attribute Template file (.xml)|*.xml"
            OpenFileDialog.FilterIndex = 1
            OpenFileDialog.FileName = strFileName

            ' Show the dialog and import the selected file.
            If OpenFileDialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                If OpenFileDialog.FileName.Length > 0 Then
                    strFileName = OpenFileDialog.FileName
                    ' The template is turned into custom view rows in RefData_DS, with the same
                    ' return codes as ImportCustomViewDefinitionData: 0 for success, -1106 for an
                    ' invalid or unknown template, anything else for an unexpected error.
                    Select Case CreateCustomViewFromCCTAttributeTemplate(RefData_DS, strFileName)
                        Case 0
                            ' The grids are reloaded so the newly created view is shown; saving
                            ' still waits for OK.
                            LoadMainData(True)
                            MsgBox("Importing process successfully completed.", MsgBoxStyle.Information, "Importing CCT Attribute Template.")
                        Case -1106
                            MsgBox("The XML file you are importing is an INVALID or UNKNOW CCT Attribute Template!", MsgBoxStyle.Exclamation, "Importing CCT Attribute Template.")
                        Case Else
                            MsgBox("Unexpected error occurred during importing process!", MsgBoxStyle.Exclamation, "Importing CCT Attribute Template.")
                    End Select
                End If
            End If
        Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

#End Region

    ' --- TRANSLATION PORTION ------------------------------------------------------------------

    '------------------------------------------------------------------------------------------
    ' Name:     TranslateUI
    ' Aim:      translate all User Interface controls.
    ' In:
    '   Refresh:
    ' Out:      none
    ' Updates:  none
    ' Returns:  none
    '------------------------------------------------------------------------------------------
    Friend Sub TranslateUI(Optional ByVal Refresh As Boolean = False)
        '
        ' ERRORS: -999
        '
        Try

            ' :::: REFRESH VARIABLE INITIALIZATION ::::
            If Refresh Then mblnIsTranslated = False

            ' :::: MARK FORM AS TRANSLATED ::::
            If Not mblnIsTranslated Then mblnIsTranslated = True

        Catch ex As Exception
            ' Only mblnIsTranslated changes in TranslateUI: Refresh clears it and the next
            ' statement sets it again, so every call that does not throw leaves it True, and no
            ' control text is changed here.
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        '
    End Sub

    ' --- END OF TRANSLATION PORTION -----------------------------------------------------------

    '------------------------------------------------------------------------------------------
    ' Name: FrmViewDefinition_Load
    ' Aim:
    '------------------------------------------------------------------------------------------
    Private Sub FrmViewDefinition_Load(ByVal sender As System.Object,
                                       ByVal e As System.EventArgs) Handles MyBase.Load

        ' InitForm and LoadMainData share one Try, so an exception in InitForm skips the data load
        ' and is only reported through ErrHnd.
        Try
            ' Initilize form properties.
            InitForm()

            LoadMainData(True)
        Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------
    ' Name: FrmViewDefinition_FormClosing
    ' Aim:
    '------------------------------------------------------------------------------------------
    Private Sub FrmViewDefinition_FormClosing(ByVal sender As System.Object,
                                              ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Unless mblnDoCancel is set, closing asks about unsaved view data and then about unsaved
        ' column data, in that order, each only when its dirty flag is set.
        Try
            If Not mblnDoCancel Then
                If mblnIsViewDirtyRow Then AskToSaveViewData()
                If mblnIsViewColDirtyRow Then AskToSaveViewColData()
            End If

            ' The cached selected rows are released when the form closes.
            If mdrSelectedViewGridRow IsNot Nothing Then mdrSelectedViewGridRow = Nothing
            If mdrSelectedViewColGridRow IsNot Nothing Then mdrSelectedViewColGridRow = Nothing

        Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------
    ' Name: DgvView_SelectionChanged
    ' Aim:
    '------------------------------------------------------------------------------------------
    Private Sub DgvView_SelectionChanged(ByVal sender As System.Object,
                                         ByVal e As System.EventArgs) Handles dgvView.SelectionChanged
        Try
            ' No prompt while the grid is being reloaded, because selection changes raised by the
            ' reload itself must not ask the user. SetViewPropsValue runs in every case, so the
            ' fields follow the new selection.
            If mblnIsViewDirtyRow Then
                If Not mblnIsViewGridLoading Then AskToSaveViewData()
            End If

            SetViewPropsValue(dgvView)

        Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------
    ' Name: DgvViewCol_SelectionChanged
    ' Aim:
    '------------------------------------------------------------------------------------------
    Private Sub DgvViewCol_SelectionChanged(ByVal sender As System.Object,
                                            ByVal e As System.EventArgs) Handles dgvViewCol.SelectionChanged
        Try
            ' Same rule as DgvView_SelectionChanged, applied to the column grid and its loading
            ' flag.
            If mblnIsViewColDirtyRow Then
                If Not mblnIsViewColGridLoading Then AskToSaveViewColData()
            End If

            ' Called after any save prompt, so the fields show the newly selected column row.
            SetViewColPropsValue(dgvViewCol)

        Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------
    ' Name: TsbView_Add_Click
    ' Aim:
    '------------------------------------------------------------------------------------------
    Private Sub TsbView_Add_Click(ByVal sender As System.Object,
                                  ByVal e As System.EventArgs) Handles tsbView_Add.Click
        '
        AddView()
        '
    End Sub

    '------------------------------------------------------------------------------------------
    ' Name: TsbViewCol_Add_Click
    ' Aim:
    '------------------------------------------------------------------------------------------
    Private Sub TsbViewCol_Add_Click(ByVal sender As System.Object,
                                     ByVal e As System.EventArgs) Handles tsbViewCol_Add.Click
        '
        AddViewCol()
        '
    End Sub

    '------------------------------------------------------------------------------------------
    ' Name: TsbView_Delete_Click
    ' Aim:
    '------------------------------------------------------------------------------------------
    Private Sub TsbView_Delete_Click(ByVal sender As System.Object,
                                     ByVal e As System.EventArgs) Handles tsbView_Delete.Click
        ' DeleteView receives the cached selected view row.
        DeleteView(mdrSelectedViewGridRow)
    End Sub

    '------------------------------------------------------------------------------------------
    ' Name: TsbViewCol_Delete_Click
    ' Aim:
    '------------------------------------------------------------------------------------------
    Private Sub TsbViewCol_Delete_Click(ByVal sender As System.Object,
                                        ByVal e As System.EventArgs) Handles tsbViewCol_Delete.Click
        ' The return code is ignored; DeleteViewCol has already reported any exception through
        ' ErrHnd.
        DeleteViewCol(mdrSelectedViewColGridRow)
    End Sub

    '------------------------------------------------------------------------------------------
    ' Name: TlsView_Edit_Click
    ' Aim:
    '------------------------------------------------------------------------------------------
    Private Sub TlsView_Edit_Click(ByVal sender As System.Object,
                                   ByVal e As System.EventArgs) Handles tsbView_Edit.Click
        Try
            ' While this flag is True, TabMain_Selecting refuses to change tabs.
            mblnIsViewEditMode = True
            SetViewEditMode(mblnIsViewEditMode)

        Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------
    ' Name: TlsViewCol_Edit_Click
    ' Aim:
    '------------------------------------------------------------------------------------------
    Private Sub TlsViewCol_Edit_Click(ByVal sender As System.Object,
                                      ByVal e As System.EventArgs) Handles tsbViewCol_Edit.Click
        Try
            ' While this flag is True, TabMain_Selecting refuses to change tabs.
            mblnIsViewColEditMode = True
            SetViewColEditMode(mblnIsViewColEditMode)

        Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------
    ' Name: Tsbview_Cancel_Click
    ' Aim:
    '------------------------------------------------------------------------------------------
    Private Sub Tsbview_Cancel_Click(ByVal sender As System.Object,
                                     ByVal e As System.EventArgs) Handles tsbView_Cancel.Click
        ' The return code is ignored; errors are already reported inside CancelView.
        CancelView()
    End Sub

    '------------------------------------------------------------------------------------------
    ' Name: TsbviewCol_Cancel_Click
    ' Aim:
    '------------------------------------------------------------------------------------------
    Private Sub TsbviewCol_Cancel_Click(ByVal sender As System.Object,
                                        ByVal e As System.EventArgs) Handles tsbViewCOl_Cancel.Click
        ' The return code is ignored; errors are already reported inside CancelViewCol.
        CancelViewCol()
    End Sub

    '------------------------------------------------------------------------------------------
    ' Name: TsbView_Save_Click
    ' Aim:
    '------------------------------------------------------------------------------------------
    Private Sub TsbView_Save_Click(ByVal sender As System.Object,
                                   ByVal e As System.EventArgs) Handles tsbView_Save.Click
        ' Saves the view row into the in-memory dataset through SaveViewData; the file itself is
        ' written only by BtnOK_Click.
        SaveViewData()
    End Sub

    '------------------------------------------------------------------------------------------
    ' Name: TsbViewCol_Save_Click
    ' Aim:
    '------------------------------------------------------------------------------------------
    Private Sub TsbViewCol_Save_Click(ByVal sender As System.Object,
                                      ByVal e As System.EventArgs) Handles tsbViewCol_Save.Click
        SaveViewColData()
    End Sub

    '------------------------------------------------------------------------------------------
    ' Name: TsbView_Refresh_Click
    ' Aim:
    '------------------------------------------------------------------------------------------
    Private Sub TsbView_Refresh_Click(ByVal sender As System.Object,
                                      ByVal e As System.EventArgs) Handles tsbView_Refresh.Click
        ' LoadMainData(True) reloads both view and column data, the same call the imports make
        ' after success.
        LoadMainData(True)
    End Sub

    '------------------------------------------------------------------------------------------
    ' Name: TsbViewCol_Refresh_Click
    ' Aim:
    '------------------------------------------------------------------------------------------
    Private Sub TsbViewCol_Refresh_Click(ByVal sender As System.Object,
                                         ByVal e As System.EventArgs) Handles tsbViewCol_Refresh.Click
        ' Reloads only the column grid, the same call DeleteViewCol makes after removing rows.
        LoadViewColData(True)
    End Sub

    '------------------------------------------------------------------------------------------
    ' Name: ViewValue_Manually_Changed
    ' Aim:  sub triggered whe, for any reason (keyboard, validation...) a user property value
    '       change.
    '------------------------------------------------------------------------------------------
    Private Sub ViewValue_Manually_Changed(ByVal sender As Object,
                                           ByVal e As System.EventArgs) Handles txtView_Name.TextChanged,
                                                                                chkView_IsActive.CheckedChanged, txtView_SortOrder.TextChanged
        Try
            ' Shared by the view name, IsActive and sort order controls; the loading flags decide
            ' whether this change counts.
            SetViewDataRowAsDirty()

        Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------
    ' Name: ViewColValue_Manually_Changed
    ' Aim:  sub triggered whe, for any reason (keyboard, validation...) a user property value
    '       change.
    '------------------------------------------------------------------------------------------
    Private Sub ViewColValue_Manually_Changed(ByVal sender As Object,
                                              ByVal e As System.EventArgs) Handles txtViewCol_DisplayLabel.TextChanged,
                                                                                   txtViewCol_Property.TextChanged, txtViewCol_LowLimitValue.TextChanged,
                                                                                   txtViewCol_HighLimitValue.TextChanged, txtViewCol_MaxLength.TextChanged,
                                                                                   txtViewCol_DefaultValue.TextChanged, txtViewCol_SortOrder.TextChanged,
                                                                                   txtViewCol_AttributeName.TextChanged
        Try
            ' The dirty flag is set before any ErrorProvider mark is cleared;
            ' SetViewColDataRowAsDirty ignores the change while the loading flags are set.
            SetViewColDataRowAsDirty()

            ' Setting an empty message removes the ErrorProvider icon, so a field flagged as
            ' invalid loses its mark as soon as the user edits it.
            If sender Is txtViewCol_LowLimitValue Then ErrorProvider.SetError(txtViewCol_LowLimitValue, "")
            If sender Is txtViewCol_HighLimitValue Then ErrorProvider.SetError(txtViewCol_HighLimitValue, "")
            If sender Is txtViewCol_DefaultValue Then ErrorProvider.SetError(txtViewCol_DefaultValue, "")

        Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------
    ' Name: TmrSetViewFocus_Tick
    ' Aim:
    '------------------------------------------------------------------------------------------
    Private Sub TmrSetViewFocus_Tick(ByVal sender As System.Object,
                                     ByVal e As System.EventArgs) Handles tmrSetViewFocus.Tick
        Try
            ' The timer is disabled first so it fires only once per start, then focus moves to the
            ' view name box.
            tmrSetViewFocus.Enabled = False
            txtView_Name.Focus()

        Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------
    ' Name: TmrSetViewColFocus_Tick
    ' Aim:
    '------------------------------------------------------------------------------------------
    Private Sub TmrSetViewColFocus_Tick(ByVal sender As System.Object,
                                        ByVal e As System.EventArgs) Handles tmrSetViewColFocus.Tick
        Try
            ' One-shot, as in TmrSetViewFocus_Tick: the timer is stopped before focus moves to the
            ' column label box.
            tmrSetViewColFocus.Enabled = False
            txtViewCol_DisplayLabel.Focus()

        Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------
    ' Name: BtnOK_Click
    ' Aim:
    '------------------------------------------------------------------------------------------
    Private Sub BtnOK_Click(ByVal sender As System.Object,
                            ByVal e As System.EventArgs) Handles btnOK.Click
        Try
            ' Writes the whole RefData_DS. On 0, IsViewDefinitionChanged is set for the form's
            ' caller and the form closes; on any other code, the form stays open so the user can
            ' try again.
            Select Case ModUtility.SaveRefDataDS(RefData_DS)
                Case 0
                    IsViewDefinitionChanged = True
                    ' Close raises FormClosing, which can still ask about unsaved row edits unless
                    ' mblnDoCancel is set.
                    Me.Close()
                Case Else
                    MsgBox("An unexpected error occurred while the program was saving the data.", MsgBoxStyle.Critical, "Program error.")
            End Select

        Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
            ' After an exception, the form still closes, but IsViewDefinitionChanged is not set on
            ' this path.
            Me.Close()
        End Try
    End Sub

    '------------------------------------------------------------------------------------------
    ' Name: TabMain_Selected
    ' Aim:
    '------------------------------------------------------------------------------------------
    Private Sub TabMain_Selected(ByVal sender As System.Object,
                                 ByVal e As System.Windows.Forms.TabControlEventArgs) Handles tabMain.Selected
        Try
            ' Runs after a tab change and uses the same steps as DgvView_SelectionChanged: ask
            ' about dirty view data unless the grid is loading, then call SetViewPropsValue with
            ' dgvView.
            If mblnIsViewDirtyRow Then
                If Not mblnIsViewGridLoading Then AskToSaveViewData()
            End If

            SetViewPropsValue(dgvView)

        Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    '------------------------------------------------------------------------------------------
    ' Name: TabMain_Selecting
    ' Aim:
    '------------------------------------------------------------------------------------------
    Private Sub TabMain_Selecting(ByVal sender As System.Object,
                                  ByVal e As System.Windows.Forms.TabControlCancelEventArgs) Handles tabMain.Selecting
        Try
            ' Cancelling the Selecting event keeps the current tab while either view or column
            ' edit mode is on; CancelView and CancelViewCol clear these flags.
            If mblnIsViewEditMode Or mblnIsViewColEditMode Then e.Cancel = True


        Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

End Class
