' Shows each worksheet of an Open XML spreadsheet as a tab holding a read-only grid preview, and
' records which sheet the user picks. The caller passes the document to the constructor, may
' change the row and column limits, then calls InitTabPages and shows the dialog. After OK, it
' reads the selected relationship id and sheet name. Each tab's Name carries the sheet's
' relationship id and its Text the sheet name, and the selection handler copies both into the
' fields behind the read-only properties.
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet

Public Class frm_ExcelWksSelect

    'translation support
    Const TRANSLATE_CONTEXT As String = "ExcelWksSelect"
    Private mblnIsTranslated As Boolean = False

    ''' <summary>
    ''' Both stay empty until a tab is selected and return to empty when there is no selection.
    ''' </summary>
    Private mstrWkSheetPrtID_Selected As String = ""
    Private mstrWkSheetName_Selected As String = ""

    Friend ReadOnly Property WorksheetPartID_Selected As String
        Get
            Return mstrWkSheetPrtID_Selected
        End Get
    End Property

    Friend ReadOnly Property WorksheetName_Selected As String
        Get
            Return mstrWkSheetName_Selected
        End Get
    End Property

    Friend ReadOnly Property SpreadsheetDoc As SpreadsheetDocument
        Get
            Return mobjSprdShtDoc
        End Get
    End Property

    Private mobjSprdShtDoc As SpreadsheetDocument

    ''' <summary>
    ''' Both limits default to 50 and are handed to GetWorksheetData once per sheet inside
    ''' InitTabPages, so they only affect grids built after they are set.
    ''' </summary>
    Private mintNumberOfRowsToRead As UInt32 = 50
    Private mintNumberOfColumnsToRead As UInt32 = 50

    Public Property NumberOfRowsToRead As UInt32
        Get
            Return mintNumberOfRowsToRead
        End Get
        Set(value As UInt32)
            mintNumberOfRowsToRead = value
        End Set
    End Property

    Public Property NumberOfColumnsToRead As UInt32
        Get
            Return mintNumberOfColumnsToRead
        End Get
        Set(value As UInt32)
            mintNumberOfColumnsToRead = value
        End Set
    End Property

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Only stores the reference, which the parameterless InitTabPages reads; the form neither
    ''' opens nor closes the document.
    ''' </summary>
    Public Sub New(ByRef SpreadSheetDoc As SpreadsheetDocument)

        ' This call is required by the designer.
        InitializeComponent()

        Try
            mobjSprdShtDoc = SpreadSheetDoc

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, False)
        End Try

        ' Add any initialization after the InitializeComponent() call.

    End Sub


    Private Property mExcel_xlsx As Object


    Public Function InitTabPages() As Boolean

        Return InitTabPages(mobjSprdShtDoc)

    End Function

    ''' <summary>
    ''' Returns False without adding tabs when the document, workbook part, workbook or sheet list
    ''' is missing or empty, and also when an exception is reported through ErrHnd. It returns True
    ''' only after every sheet has a tab and the selection has been captured.
    ''' </summary>
    Public Function InitTabPages(ByRef SpreadsheetDoc As SpreadsheetDocument) As Boolean

        Dim objTabPage As TabPage
        Dim objDataGrid As DataGridView

        Dim blnRetVal As Boolean = False

        Try
            If SpreadsheetDoc Is Nothing Then Exit Function
            If SpreadsheetDoc.WorkbookPart Is Nothing Then Exit Function
            If SpreadsheetDoc.WorkbookPart.Workbook Is Nothing Then Exit Function
            If SpreadsheetDoc.WorkbookPart.Workbook.Sheets Is Nothing Then Exit Function

            'exit if no worksheets
            If SpreadsheetDoc.WorkbookPart.Workbook.Sheets.Count = 0 Then Exit Function

            'load data for each worksheet
            For Each objSheet As DocumentFormat.OpenXml.Spreadsheet.Sheet In SpreadsheetDoc.WorkbookPart.Workbook.Sheets.Elements(Of Sheet)
                ' The sheet's Id is its relationship id, used both to resolve the WorksheetPart
                ' and as the tab key that TabPages.Item looks up below.
                Dim strRelID As String = objSheet.Id
                Dim objWkShtPart As DocumentFormat.OpenXml.Packaging.WorksheetPart = CType(SpreadsheetDoc.WorkbookPart.GetPartById(strRelID), WorksheetPart)

                'load data into worksheet datatable
                Dim objDataTable = GetWorksheetData(SpreadsheetDoc, objWkShtPart, mintNumberOfRowsToRead, mintNumberOfColumnsToRead)

                'create tab page for worksheet then add the Tab page
                objTabPage = New TabPage

                With objTabPage
                    .Name = strRelID
                    .Text = objSheet.Name
                End With

                Me.TabControl_WorkSheets.TabPages.Add(objTabPage)


                'create a datagrid then add it to the Tab page
                objDataGrid = New DataGridView

                With objDataGrid
                    .AllowUserToAddRows = False
                    .AllowUserToDeleteRows = False
                    .AllowUserToOrderColumns = False
                    .DataSource = objDataTable
                    .ReadOnly = True
                    .Parent = TabControl_WorkSheets.TabPages.Item(strRelID)
                    .Dock = DockStyle.Fill
                    .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomCenter

                    ' Creating the control here lets the columns bound from the data table exist
                    ' when the header loop below runs.
                    .CreateControl()

                    'update the column header for the data grid
                    For Each objCol As DataGridViewColumn In objDataGrid.Columns

                        ' The data property name is read as a zero-based column index, and the
                        ' header gets GetColumnName of that index plus one. For example, "2" gives
                        ' GetColumnName(3), while a name that does not parse stays 0 and gives
                        ' GetColumnName(1).
                        Dim RedID As UInt32 = 0
                        UInt32.TryParse(objCol.DataPropertyName, RedID)

                        objCol.HeaderText = GetColumnName(RedID + 1)
                        objCol.SortMode = DataGridViewColumnSortMode.NotSortable


                    Next

                End With

            Next
            ' Called directly so the selected id and name reflect the tab current after loading,
            ' even when the user never changes tabs.
            TabControl_WorkSheets_SelectedIndexChanged(Nothing, Nothing)

            blnRetVal = True

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, False)
        End Try

        Return blnRetVal

    End Function


    Private Sub Button_OK_Click(sender As Object, e As EventArgs) Handles Button_OK.Click

        Me.DialogResult = Windows.Forms.DialogResult.OK

        Me.Close()

    End Sub

    Private Sub Button_Cancel_Click(sender As Object, e As EventArgs) Handles Button_Cancel.Click

        Me.DialogResult = Windows.Forms.DialogResult.Cancel

        Me.Close()

    End Sub

    Private Sub TabControl_WorkSheets_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabControl_WorkSheets.SelectedIndexChanged

        'update the part ID and name for the user selected work sheet
        Try
            ' SelectedIndex is -1 when the control has no tabs, and SelectedTab then has nothing
            ' to read.
            If TabControl_WorkSheets.SelectedIndex < 0 Then
                'no data
                mstrWkSheetPrtID_Selected = ""
                mstrWkSheetName_Selected = ""
            Else
                With TabControl_WorkSheets
                    mstrWkSheetPrtID_Selected = .SelectedTab.Name
                    mstrWkSheetName_Selected = .SelectedTab.Text
                End With
            End If

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, False)
        End Try

    End Sub
End Class
