' Sets up the view-definition form. The constructor builds the designer controls, translates and
' orders them, and copies pRefData_DS into the form's own RefData_DS when it is set. InitForm then
' styles both grids, fills three small attribute tables, resets the dirty and edit-mode state and
' empties the property combo. LoadMainData refreshes the view grid, re-selects a row and passes it
' to SetViewPropsValue. Boolean loading flags are raised around programmatic loads and lowered
' afterwards, and every routine here reports exceptions through ErrHnd rather than rethrowing
' them.
Imports System.Threading
Imports System.Windows.Forms.VisualStyles
Imports JALBERIO.tools.garveVex.Objects

Partial Public Class FrmViewDefinition
    Inherits System.Windows.Forms.Form

    Friend Sub New()
        MyBase.New()
        Try
            'this call is required by the windows form designer
            InitializeComponent()
            TranslateUI(False)
            SetControlTabIndex()
            ' The local dataset is cleared before the merge, so it ends up holding only the rows
            ' of pRefData_DS and nothing left over.
            If Not pRefData_DS Is Nothing Then
                ' Both grid-loading flags are True only while the merge runs, so any code that
                ' reads them during it can tell a programmatic load from a user change.
                mblnIsViewGridLoading = True
                mblnIsViewColGridLoading = True
                Me.RefData_DS.Clear()
                Me.RefData_DS.Merge(pRefData_DS)
                mblnIsViewGridLoading = False
                mblnIsViewColGridLoading = False
            End If

            ' The sort-order label and text box start hidden, whatever the designer set.
            lblSortOrder.Visible = False
            txtView_SortOrder.Visible = False

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name,
                                      ex.Message, False)
        End Try
    End Sub

    Private mblnIsTranslated As Boolean = False
    Private mblnIsViewDirtyRow As Boolean = False

    Private mblnIsViewGridLoading As Boolean = False
    Private mblnIsViewPropsLoading As Boolean = False
    Private mblnIsViewEditMode As Boolean = False
    ''' <summary>
    ''' Row indexes start at 0, which is the first grid row.
    ''' </summary>
    Private mintLastSelectedViewRowIndex As Integer = 0
    Private mblnIsViewColDirtyRow As Boolean = False

    Private mblnIsViewColGridLoading As Boolean = False
    Private mblnIsViewColPropsLoading As Boolean = False
    Private mblnIsViewColEditMode As Boolean = False
    Private mintLastSelectedViewColRowIndex As Integer = 0
    Private mblnIsViewColObjPropertyComboLoading As Boolean = False
    ''' <summary>
    ''' One attribute table for each prefix: AV, BV and MV. LoadObjectASttributeDT fills them.
    ''' </summary>
    Private mdtAV_Attribute As Utils_DS.ObjectAttributeDataTable = New Utils_DS.ObjectAttributeDataTable
    Private mdtBV_Attribute As Utils_DS.ObjectAttributeDataTable = New Utils_DS.ObjectAttributeDataTable
    Private mdtMV_Attribute As Utils_DS.ObjectAttributeDataTable = New Utils_DS.ObjectAttributeDataTable

    Private mblnDoCancel As Boolean = False

    ''' <summary>
    ''' Declared WithEvents so that methods with Handles clauses on this field receive its
    ''' ViewColumn events.
    ''' </summary>
    Private WithEvents _selectedObjectInfo As ViewColumn

    ''' <summary>
    ''' Does nothing when dt is Nothing. Otherwise it builds a typed row from the three values and
    ''' appends it.
    ''' </summary>
    Private Sub AddDataRow(ByRef dt As Utils_DS.ObjectAttributeDataTable, id As Integer, description As String, dataType As String)
        Try
            If Not dt Is Nothing Then
                Dim dr As Utils_DS.ObjectAttributeRow = dt.NewObjectAttributeRow()
                If Not dr Is Nothing Then
                    With dr
                        .ID = id
                        .Description = description
                        .DataType = dataType
                    End With
                    dt.AddObjectAttributeRow(dr)
                End If
            End If
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name,
                                      ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Each table is cleared before it is filled, so repeated calls do not add duplicate rows. AV
    ''' ends with two FLOAT rows, BV and MV with one each.
    ''' </summary>
    Private Sub LoadObjectASttributeDT()
        Try
            If Not mdtAV_Attribute Is Nothing Then
                'AV Only
                mdtAV_Attribute.Clear()
                AddDataRow(mdtAV_Attribute, 3113, "Default Value   (ID 3113)", "FLOAT")
                AddDataRow(mdtAV_Attribute, 22, "COV Increment   (ID 22)", "FLOAT")
            End If

            If Not mdtBV_Attribute Is Nothing Then
                'BV only
                mdtBV_Attribute.Clear()
                AddDataRow(mdtBV_Attribute, 3113, "Default Value   (ID 3113)", "FLOAT")
            End If

            If Not mdtMV_Attribute Is Nothing Then
                'MV Only
                mdtMV_Attribute.Clear()
                AddDataRow(mdtMV_Attribute, 3113, "Default Value   (ID 3113)", "FLOAT")
            End If
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name,
                                      ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns 0 on success and -999 when an exception was caught and reported.
    ''' </summary>
    Private Function InitForm() As Integer
        Try
            InitForm = -99

            InitGridView(dgvView)
            InitGridView(dgvViewCol)
            LoadObjectASttributeDT()

            ' The dirty and edit-mode flags are reset first, and then the same values go to the
            ' save-button and edit-mode setters so the controls match the flags.
            mblnIsViewDirtyRow = False
            EnableViewSaveButton(mblnIsViewDirtyRow)
            mblnIsViewEditMode = False
            SetViewEditMode(mblnIsViewEditMode)

            mblnIsViewColDirtyRow = False
            EnableViewColSaveButton(mblnIsViewColDirtyRow)
            mblnIsViewColEditMode = False
            SetViewColEditMode(mblnIsViewColEditMode)

            ' The combo's data source is cleared while the loading flags are raised.
            mblnIsViewPropsLoading = True
            mblnIsViewColObjPropertyComboLoading = True
            cmbViewCol_PropertyID.DataSource = Nothing
            mblnIsViewColObjPropertyComboLoading = False
            mblnIsViewPropsLoading = False

            ToolTip.SetToolTip(lblViewCol_AttributeName, "Example: 'AV:1331'")

            InitForm = 0
        Catch ex As Exception
            InitForm = -999
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name,
                                      ex.Message, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns 0 once InitDataGridViewStyle has run, or -999 if it threw.
    ''' </summary>
    Private Function InitGridView(ByRef Grid As DataGridView) As Integer
        Try
            InitGridView = -99
            InitDataGridViewStyle(Grid)
            InitGridView = 0
        Catch ex As Exception
            InitGridView = -999
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name,
                                      ex.Message, False)
        End Try
    End Function

    ''' <summary>
    ''' Nothing is reloaded while the grid already has rows, unless Reload is True. Returns 0, or
    ''' -999 after reporting an exception.
    ''' </summary>
    Private Function LoadMainData(Optional Reload As Boolean = False) As Integer
        Try
            LoadMainData = -99


            If dgvView.Rows.Count = 0 Or Reload Then
                mblnIsViewGridLoading = True
                dgvView.Refresh()
                mblnIsViewGridLoading = False

                If dgvView.Rows.Count > 0 Then
                    ' The selection is cleared first, so only the row chosen below stays selected.
                    dgvView.ClearSelection()
                    ' With no remembered row, the last row is chosen. For example, with three rows
                    ' it picks index 2.
                    If mdrSelectedViewGridRow Is Nothing Then
                        dgvView.Rows(dgvView.Rows.Count - 1).Selected = True
                        dgvView.CurrentCell = dgvView.Rows(dgvView.Rows.Count - 1).Cells(0)
                    Else
                        Dim intSelectedRow As Integer = -1
                        For Each row As DataGridViewRow In dgvView.Rows
                            ' Matches by the text of the first cell. For example, with rows whose
                            ' IDs are 4, 7 and 9 and a remembered ID of 7, intSelectedRow becomes
                            ' 1.
                            If row.Cells(0).Value.ToString().Equals(mdrSelectedViewGridRow.ID.ToString) Then
                                intSelectedRow = row.Index
                                Exit For
                            End If
                        Next
                        If intSelectedRow >= 0 Then
                            dgvView.Rows(intSelectedRow).Selected = True
                            dgvView.CurrentCell = dgvView.Rows(intSelectedRow).Cells(0)
                        Else
                            dgvView.Rows(0).Selected = True
                            dgvView.CurrentCell = dgvView.Rows(0).Cells(0)

                        End If
                    End If
                    ' Runs only when the grid has rows, after CurrentCell has been set.
                    SetViewPropsValue(dgvView)
                End If

            End If

            LoadMainData = 0
        Catch ex As Exception
            LoadMainData = -999
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name,
                                      ex.Message, False)
        End Try
    End Function


End Class
