' Moves tabular data between Open XML spreadsheets and DataTables. The import path opens a
' workbook read-only and asks the user to pick a worksheet when there are several. It reads that
' sheet into a raw DataTable through ModExcel_xlsx.GetWorksheetData, matches the sheet's heading
' row to the caller's table by column name, and converts each data row under an import column
' definition. The export path copies a template into the target file, writes optional heading rows
' and one row per DataRow into the template's first sheet, and saves by disposing the document.
' The remaining helpers delete one column's cells by letter and add a hidden, zero-width column
' entry to the sheet named "Sheet1".
Imports System.Threading
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Public Class ClsExcel_xlsx

    Public Const ERROR_IMPORT_WRONG_FILE As Integer = -500
    ''' <summary>
    ''' The reader compares this value with an exception's HResult. As a 32-bit hex literal with the
    ''' top bit set, it is a negative Integer, which matches the Integer HResult.
    ''' </summary>
    Public Const ERROR_IMPORT_OPEN_FILE As Integer = &H80070020

    ''' <summary>
    ''' Holds the decimal separator used to rewrite numeric text during import. Each import first
    ''' reloads it from ModUtility.GetDecSeparator, so "." applies only until then.
    ''' </summary>
    Private mstrDecSeparator As String = "."


    ''' <summary>
    ''' Result of one import. Success becomes True only when the import runs to its end, or when
    ''' there is no target table to fill. ColumnCollection then holds the target columns that the
    ''' sheet did not supply, each mapped to -1.
    ''' </summary>
    Structure ImportFeedback
        Dim Success As Boolean
        Dim FileNamePath As String
        Dim RowsRead As Integer
        Dim RowsImported As Integer
        Dim Columns As Integer
        Dim Cancelled As Boolean
        Dim ErrorNumber As Integer
        Dim ErrorMessage As String
        Dim ColumnCollection As Dictionary(Of String, Integer)
    End Structure


    ''' <summary>
    ''' Fills TargetTable from the sheet the user picks in ExcelFileNamePath. Sheet row 0 supplies
    ''' the column names, row 1 is treated as a second heading row, and data starts at row 2. A
    ''' source column is used only when its heading equals a target column name. Values are
    ''' normalised by CheckAndFixValue, converted to the target column's type, and checked against
    ''' the ImportColumnDefinition flags MustContainValue and MaxLength. A row is added only if
    ''' every used column passes.
    ''' </summary>
    Friend Function ExcelWkSht2DataTable(ByRef TargetTable As DataTable, ByRef ImportColumnDefinition As ImpExpExcel_DS.ImportColumnsDefinitionDataTable, ByVal ExcelFileNamePath As String, Optional ItemCategory_ID As Integer = 0) As ImportFeedback

        Dim rtn As ImportFeedback
        ' Resets every field of the structure to its default, so each early Return below reports
        ' Success False with zero counts.
        rtn = Nothing

        Try
            Dim Sourcetbl As DataTable
            Dim SourceRow As DataRow, targetRow As DataRow
            Dim SourceColName As String
            Dim ColumnCollection As New Dictionary(Of String, Integer)
            Dim ColumnNameCollection As New Dictionary(Of Integer, String)
            Dim newcolumnCollection As New Dictionary(Of String, Integer)
            Dim value As Object
            Dim str255 As String, strMsg As String, strHead As String
            Dim ImportColumnDefinitionRow As ImpExpExcel_DS.ImportColumnsDefinitionRow
            Dim i As Integer, importedRows As Integer
            Dim ValueOK As Boolean, NoMaxLengthErrMsg As Boolean = True
            Dim NewUsername As String = "", IDX_username As Integer = -1

            ' The separator is reloaded on every call, because the numeric rewrite further down
            ' depends on it.
            mstrDecSeparator = ModUtility.GetDecSeparator()

            rtn.Success = False
            rtn.FileNamePath = ""
            rtn.RowsImported = 0
            rtn.RowsRead = 0
            rtn.Columns = 0
            rtn.ColumnCollection = Nothing
            rtn.ErrorNumber = 0
            rtn.ErrorMessage = ""

            ' Having no table, or a table with no columns, counts as a successful import of
            ' nothing; the file is not even checked.
            If TargetTable Is Nothing OrElse TargetTable.Columns.Count = 0 Then
                rtn.Success = True
                Return rtn
            End If

            If String.IsNullOrEmpty(ExcelFileNamePath) Then
                ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, "Excel filename is empty", False)
                Return rtn
            End If

            If Not My.Computer.FileSystem.FileExists(ExcelFileNamePath) Then
                ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, "The following file doesn't exist: '" & ExcelFileNamePath & "'", False)
                Return rtn
            Else
                rtn.FileNamePath = ExcelFileNamePath
            End If

            ' NewUsername is passed as the ByRef sheet name, so on return it holds the name of the
            ' chosen sheet. An empty result or a failed read returns Success False, with
            ' ErrorNumber and ErrorMessage filled in by the reader.
            Sourcetbl = ExcelWkSht2DataTable(ExcelFileNamePath, NewUsername, rtn.ErrorNumber, rtn.ErrorMessage)
            If Sourcetbl Is Nothing OrElse Sourcetbl.Rows.Count = 0 Then Return rtn

            SourceRow = Sourcetbl.Rows(0)

            ' The first sheet row becomes the column names so the source can be matched to
            ' TargetTable by name. A repeated heading text throws DuplicateNameException, which
            ' ends the import in the outer Catch with Success False. A blank heading keeps the
            ' column's own name, as a column name may not be empty.
            For i = 0 To Sourcetbl.Columns.Count - 1
                If SourceRow.Item(i).ToString <> "" Then Sourcetbl.Columns(i).ColumnName = SourceRow.Item(i).ToString
            Next

            ' Takes the text before the first "|" in the chosen sheet's name and passes it to
            ' ModUtility.GetInt. For example, a sheet named "12|Orders" yields the text "12".
            IDX_username = -1
            If NewUsername.Length > 0 Then
                Dim splits() As String = Split(NewUsername, "|",, CompareMethod.Binary)
                If Not splits.Length < 1 Then
                    IDX_username = ModUtility.GetInt(splits(0), 0, 0)
                End If
            End If


            ColumnCollection.Clear()
            ColumnNameCollection.Clear()


            'Collect all columns in new user defined View Table
            '###############################################################
            'TargetTable --- and Sourcetbl

            For Each col As DataColumn In TargetTable.Columns
                ' Every target column starts at index -1, which means no match was found. Target
                ' columns missing from the renamed source columns are also collected in
                ' newcolumnCollection, which is returned as ImportFeedback.ColumnCollection.
                ColumnCollection.Add(col.ColumnName, -1)
                If Not Sourcetbl.Columns.Contains(col.ColumnName) Then
                    newcolumnCollection.Add(col.ColumnName, -1)
                End If
            Next


            SourceRow = Sourcetbl.Rows(0)
            ' Row 0 is read again by index so each sheet column maps to its heading text. A
            ' heading equal to a target column stores its index; for example, "Price" in column 3
            ' sets ColumnCollection("Price") to 3.
            For i = 0 To Sourcetbl.Columns.Count - 1

                SourceColName = SourceRow(i).ToString

                ColumnNameCollection.Add(i, SourceColName)
                If ColumnCollection.ContainsKey(SourceColName) Then
                    ColumnCollection.Item(SourceColName) = i
                    '//-----------------------------------
                    ImportColumnDefinitionRow = ImportColumnDefinition.FindByColumnName(SourceColName)
                    ' A matched column with no definition row only triggers a warning, and its
                    ' index stays recorded. Matched columns that do have a definition row are
                    ' marked WasUsedByImport.
                    If ImportColumnDefinitionRow Is Nothing Then
                        MsgBox("Expected to find Column '" & SourceColName & "' in the ImportDefinition-Table", MsgBoxStyle.Critical)
                        Continue For
                    Else
                        ImportColumnDefinitionRow.WasUsedByImport = True
                    End If
                    '//-----------------------------------
                End If

            Next


            '//-----------------------------------
            strMsg = ""
            ' A Mandatory definition row fails if its name is not a target column, or if no sheet
            ' heading matched it. All missing names are shown in one message, and the import stops
            ' with Success False before any data row is read.
            For Each ImportColumnDefinitionRow In ImportColumnDefinition.Rows
                If ImportColumnDefinitionRow.Mandatory Then
                    If Not ColumnCollection.ContainsKey(ImportColumnDefinitionRow.ColumnName) OrElse ColumnCollection.Item(ImportColumnDefinitionRow.ColumnName) = -1 Then
                        strMsg &= ImportColumnDefinitionRow.ColumnName & vbCrLf
                    End If
                End If
            Next
            If strMsg <> "" Then
                strMsg = "The following mandatory column(s) is/are missing:" & vbCrLf & strMsg
                MsgBox(strMsg, MsgBoxStyle.Exclamation)
                Return rtn
            End If
            '//-----------------------------------

            If Sourcetbl.Rows.Count <= 2 Then
                ' Rows 0 and 1 are the two heading rows, so a table with two rows or fewer holds
                ' no data.
                strMsg = "There is no data, only headline info!"
                MsgBox(strMsg, MsgBoxStyle.Exclamation)
                Return rtn
            End If

            ' For each data row, a target row is built and added only if ValueOK is still True
            ' after every column. Once a column fails, the If ValueOK test skips the remaining
            ' columns of that row.
            For r As Integer = 2 To Sourcetbl.Rows.Count - 1

                SourceRow = Sourcetbl.Rows(r)
                rtn.RowsRead += 1

                targetRow = TargetTable.NewRow
                ValueOK = True

                For i = 0 To Sourcetbl.Columns.Count - 1
                    ' Only sheet columns whose index was matched to a target column are read.
                    ' ColumnNameCollection turns the index back into the shared column name.
                    If ColumnCollection.ContainsValue(i) Then
                        SourceColName = ColumnNameCollection.Item(i)

                        ' SourceRow(i) is a property passed ByRef, so VB writes the fixed value
                        ' back into the row cell. Blank numeric cells become 0, blank text cells
                        ' become "", blank date cells become 1 Jan 1901, and non-numeric text in a
                        ' numeric column becomes 0.
                        CheckAndFixValue(SourceRow(i), TargetTable.Columns(SourceColName).DataType.FullName)


                        ' Because of that fix-up, MustContainValue rejects a blank text cell (now
                        ' "") but lets a blank numeric cell through, since it has already become
                        ' 0.
                        If SourceRow(i) Is Nothing OrElse String.IsNullOrEmpty(SourceRow(i).ToString) Then
                            If ImportColumnDefinition.FindByColumnName(SourceColName).MustContainValue Then
                                ValueOK = False
                            End If
                        End If


                        If ValueOK Then
                            value = Nothing

                            Try


                                ' Select Case True runs the first case whose expression is True.
                                ' For Single, Double and Decimal targets, the separator is made to
                                ' match the system's. With ".", the text "3,5" becomes "3.5"; with
                                ' ",", the text "3.5" becomes "3,5". Replace leaves the cell
                                ' holding a string.
                                Select Case True
                                    Case TargetTable.Columns(SourceColName).DataType Is GetType(Single), TargetTable.Columns(SourceColName).DataType Is GetType(Double), TargetTable.Columns(SourceColName).DataType Is GetType(Decimal)

                                        If mstrDecSeparator = "." Then
                                            SourceRow(i) = Replace(SourceRow(i).ToString, ",", ".")
                                        Else
                                            SourceRow(i) = Replace(SourceRow(i).ToString, ".", ",")
                                        End If

                                End Select

                                ' Convert.ChangeType uses the current culture. If it throws, the
                                ' message is shown and value stays Nothing, so this target column
                                ' keeps its default and the row is still added.
                                If Not IsDBNull(SourceRow(i)) Then
                                    value = Convert.ChangeType(SourceRow(i), TargetTable.Columns(SourceColName).DataType)
                                End If
                            Catch ex As Exception
                                MsgBox("Error: " & ex.Message)
                            End Try

                            If value IsNot Nothing Then
                                ' Only string results go through the length check; every other
                                ' converted type is stored as it is.
                                Select Case value.GetType.FullName
                                    Case GetType(String).FullName

                                        ImportColumnDefinitionRow = ImportColumnDefinition.FindByColumnName(SourceColName)
                                        str255 = value.ToString
                                        ' When both limits are negative, the whole text is stored.
                                        ' Otherwise, text longer than the definition's MaxLength
                                        ' rejects the row: with MaxLength 10, an 11-character
                                        ' value skips the row. Shorter text is cut with Left to
                                        ' the target column's MaxLength.
                                        If ImportColumnDefinitionRow.MaxLength < 0 AndAlso TargetTable.Columns(SourceColName).MaxLength < 0 Then
                                            targetRow(SourceColName) = value.ToString
                                        Else
                                            If str255.Length > ImportColumnDefinitionRow.MaxLength Then

                                                strHead = "The value is to long for the column!" & vbCrLf &
                                                    "The row will be skipped!" & vbCrLf &
                                                    "Column: " & SourceColName & vbCrLf &
                                                    "Value: " & str255 & vbCrLf & vbCrLf &
                                                    "Shall additional MaxLength error messages be shown if necessary?"
                                                ' Answering No only stops further prompts for the
                                                ' rest of this import. Rows that are too long are
                                                ' still skipped silently.
                                                If NoMaxLengthErrMsg Then
                                                    If MsgBox(strHead, MsgBoxStyle.YesNo, "Max length error") = MsgBoxResult.No Then
                                                        NoMaxLengthErrMsg = False
                                                    End If
                                                End If

                                                ValueOK = False
                                            Else
                                                targetRow(SourceColName) = Left(value.ToString, TargetTable.Columns(SourceColName).MaxLength)
                                            End If
                                        End If


                                    Case Else
                                        targetRow(SourceColName) = value
                                End Select
                            End If
                        End If

                    End If


                Next

                If ValueOK Then
                    importedRows += 1
                    TargetTable.Rows.Add(targetRow)


                End If
            Next

            ' Columns reports how many target columns were matched to a sheet heading, meaning
            ' entries whose index is 0 or higher.
            Dim xCols As Integer = 0
            For Each key As String In ColumnCollection.Keys
                If ColumnCollection(key) >= 0 Then
                    xCols += 1
                End If
            Next
            rtn.Success = True
            rtn.Columns = xCols
            ' Recomputed as the number of data rows, which equals the count incremented in the row
            ' loop.
            rtn.RowsRead = Sourcetbl.Rows.Count - 2
            rtn.RowsImported = importedRows
            rtn.ErrorNumber = 0
            rtn.ColumnCollection = newcolumnCollection

            rtn.ErrorNumber = 0
            rtn.ErrorMessage = ""

        Catch ex As Exception
            ' Any unexpected exception, such as a repeated heading name, is reported here. The
            ' import returns with Success False and whatever counts were set so far.
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try

        Return rtn

    End Function


    ''' <summary>
    ''' Opens the workbook read-only and returns the chosen sheet's cells as a DataTable built by
    ''' ModExcel_xlsx.GetWorksheetData, or Nothing. SheetName receives the name of the chosen sheet.
    ''' On an exception, ErrorNumber and ErrorMessage receive its HResult and Message.
    ''' </summary>
    Friend Function ExcelWkSht2DataTable(ByVal ExcelFileNamePath As String, ByRef SheetName As String,
                            Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "") As DataTable

        Dim rtn As DataTable = Nothing
        Dim wsPart As WorksheetPart
        Dim spreadSheet As SpreadsheetDocument
        Dim FileNamePath As String
        Dim sheetID As String

        Try

            If String.IsNullOrEmpty(ExcelFileNamePath) Then
                ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, "Excel filename is empty", False)
                GoTo ErrorHandlerExit
            End If

            If Not My.Computer.FileSystem.FileExists(ExcelFileNamePath) Then
                ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, "The following file doesn't exist: '" & ExcelFileNamePath & "'", False)
                GoTo ErrorHandlerExit
            End If

            FileNamePath = ExcelFileNamePath

            ' A failed open is tried once more. If the second attempt also fails, the exception
            ' goes to the outer Catch.
            Try
                spreadSheet = SpreadsheetDocument.Open(FileNamePath, False)
            Catch ex As Exception
                spreadSheet = SpreadsheetDocument.Open(FileNamePath, False)
            End Try

            ' Returns the relationship id of the chosen worksheet part. An empty string, caused by
            ' a cancelled choice or an error, makes this method return Nothing.
            sheetID = GetImportSheet(spreadSheet, SheetName)

            If String.IsNullOrEmpty(sheetID) Then
                GoTo ErrorHandlerExit
            End If

            wsPart = CType(spreadSheet.WorkbookPart.GetPartById(sheetID), WorksheetPart)

            If wsPart Is Nothing Then
                ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, "Can't find the WorksheetPart with ID '" & sheetID & "'", False)
                GoTo ErrorHandlerExit
            End If

            ' The whole sheet is read into memory before the document is disposed, so the returned
            ' table does not depend on the file.
            rtn = ModExcel_xlsx.GetWorksheetData(spreadSheet, wsPart)
            spreadSheet.Dispose()


        Catch ex As Exception
            ErrorNumber = ex.HResult
            ErrorMessage = ex.Message

            ' Exceptions whose HResult equals ERROR_IMPORT_OPEN_FILE are not sent to ErrHnd. The
            ' caller sees them only through ErrorNumber and ErrorMessage.
            Select Case ex.HResult
                Case ERROR_IMPORT_OPEN_FILE
                Case Else
                    ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
            End Select

        End Try


ErrorHandlerExit:
        ' A cancelled sheet choice or a failed read still closes the workbook, so the file is not
        ' left open.
        If spreadSheet IsNot Nothing Then spreadSheet.Dispose()

        Return rtn


    End Function


    ''' <summary>
    ''' Chooses which worksheet to import and returns its part's relationship id, or "" if there is
    ''' none. SheetName receives the chosen sheet's name. A workbook with a single worksheet part is
    ''' used without asking; otherwise a dialog lets the user choose.
    ''' </summary>
    Private Function GetImportSheet(ByRef SpreadShtDoc As SpreadsheetDocument, ByRef SheetName As String) As String

        Dim rtn As String = ""

        Try
            Dim worksheetParts As IEnumerable(Of WorksheetPart) =
                   SpreadShtDoc.WorkbookPart.WorksheetParts

            If worksheetParts Is Nothing OrElse worksheetParts.Count = 0 Then
                ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, "Spreadsheet document doesn't contain Worksheets", False)
                GoTo ErrorHandlerExit
            End If


            ' With only one worksheet part, no dialog is shown. Its id is returned, and the name
            ' comes from the first Sheet element of the workbook.
            If worksheetParts.Count = 1 Then
                rtn = SpreadShtDoc.WorkbookPart.GetIdOfPart(worksheetParts.First)

                For Each wbSheet As Sheet In SpreadShtDoc.WorkbookPart.Workbook.Sheets.Elements(Of Sheet)()
                    SheetName = wbSheet.Name
                    Exit For
                Next

                GoTo ErrorHandlerExit
            End If

            ' With several parts, the dialog lists them. Any result other than OK returns "",
            ' which the caller treats as a cancelled import.
            Dim tabSheetSel As New frm_ExcelWksSelect
            tabSheetSel.InitTabPages(SpreadShtDoc)

            If tabSheetSel.ShowDialog() <> Windows.Forms.DialogResult.OK Then
                GoTo ErrorHandlerExit
            End If

            Dim SheetPartID As String = tabSheetSel.WorksheetPartID_Selected

            ' Both the part id and the sheet name from the dialog must be non-empty; otherwise the
            ' choice is rejected and "" is returned.
            If String.IsNullOrEmpty(SheetPartID) Then
                ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, "WorksheetPartID is empty", False)
                GoTo ErrorHandlerExit
            End If

            SheetName = tabSheetSel.WorksheetName_Selected

            If String.IsNullOrEmpty(SheetName) Then
                ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, "Worksheet Name is blank", False)
                GoTo ErrorHandlerExit
            End If

            rtn = SheetPartID

        Catch ex As Exception
            rtn = ""
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try


ErrorHandlerExit:

        Return rtn


    End Function

    ''' <summary>
    ''' Writes sourceTbl into a copy of the template named templateName, saved at fileNamePath, and
    ''' returns fileNamePath on success or "" otherwise. Sheet rows 1 and 2 hold optional headings
    ''' for columns whose names start with "_v", and data starts at row 3. Any file already at
    ''' fileNamePath is deleted first.
    ''' </summary>
    Friend Function Datatable2ExcelFileWTemplateAndExtra(ByRef sourceTbl As DataTable, templateName As String, fileNamePath As String, view_ID As Integer, Optional sheetName As String = "") As String
        Dim rtn = ""
        Dim cultureBev As System.Globalization.CultureInfo = System.Globalization.CultureInfo.CurrentCulture
        Dim document As SpreadsheetDocument = Nothing
        Try
            Dim row1 As UInt32

            ' The export runs under en-US culture so that culture-dependent value formatting uses
            ' that culture. The original culture is restored at ErrorHandlerExit, which every path
            ' reaches, including after the Catch.
            Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

            '//-----------------------------------

            '20190313 to have auto-elongation working we have to add an empty row
            'Also starting with 1+2==rowIND starting as well with 3 for the first inserte data.
            'The headlines are in row 2 (after plus 1 = 3) (20190313)
            'It seems that the Cell-Collection of the Row-Instantioned must be the real existing one...(20190313)
            '########################################################
            If Not String.IsNullOrEmpty(fileNamePath) AndAlso (Right(fileNamePath, 5) = ".xlsx" Or Right(fileNamePath, 5) = ".xlsm") Then

                ' Only paths ending exactly in ".xlsx" or ".xlsm" (a case-sensitive check) are
                ' written; any other path returns "" and no file is touched. The template is
                ' looked up in the folder given by pInitSettings.GetTemplatePath.
                Dim templateFNP As String = pInitSettings.GetTemplatePath() & "\" & templateName

                ' The target file is replaced by a fresh copy of the template. A missing template
                ' produces a message and writes nothing.
                If FileIO.FileSystem.FileExists(templateFNP) Then
                    If FileIO.FileSystem.FileExists(fileNamePath) Then
                        Kill(fileNamePath)
                    End If
                    FileIO.FileSystem.CopyFile(templateFNP, fileNamePath)

                    If Not FileIO.FileSystem.FileExists(fileNamePath) Then
                        GoTo ErrorHandlerExit
                    End If
                Else
                    MsgBox("Error: the following Export Template does not exist:" & vbCrLf & vbCrLf & templateFNP, MsgBoxStyle.Critical, "Error")
                    GoTo ErrorHandlerExit
                End If

                Try

                    document = SpreadsheetDocument.Open(fileNamePath, True)

                Catch ex As Exception
                    document = SpreadsheetDocument.Open(fileNamePath, True)
                End Try

                If document.WorkbookPart Is Nothing Then
                    document.AddWorkbookPart()
                End If

                '######################################
                Dim wbPart As WorkbookPart = document.WorkbookPart

                Dim wbsheets As IEnumerable(Of Sheet) =
                                        document.WorkbookPart.Workbook.GetFirstChild(Of Sheets).Elements(Of Sheet)()

                If wbsheets.Count = 0 Then
                    ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName,
                           System.Reflection.MethodInfo.GetCurrentMethod.Name,
                           "The template doesn't contain a sheet!", False)
                    GoTo ErrorHandlerExit
                Else


                    ' Only the first sheet of the template is used. It is renamed when sheetName
                    ' is given, and all data goes into it.
                    If sheetName.Length > 0 Then
                        wbsheets.First.Name = sheetName
                    End If
                End If


                Dim wsPart As WorksheetPart = CType(document.WorkbookPart.GetPartById(wbsheets.First.Id.Value), WorksheetPart)
                Dim targetSheetData As SheetData = wsPart.Worksheet.GetFirstChild(Of SheetData)()

                Dim rowN As Row
                Dim valueCell As Cell

                ' row1 is the 1-based sheet row being written. Rows 1 and 2 are headings, so the
                ' first DataRow lands in row 3 and the tenth in row 12.
                row1 = 0

                row1 += 1 '#### First Headline view designation

                Dim col2 As UInt32

                ' Row 1 gets the column name of each "_v" column. col2 advances for every column,
                ' so each heading sits above its data column: a "_v" column in third position gets
                ' its heading in column 3. The cells are appended to the first Row already in the
                ' template's SheetData.
                If view_ID > 0 Then
                    col2 = 1
                    For Each sourcetblCol As DataColumn In sourceTbl.Columns
                        If Left(sourcetblCol.ColumnName, 2) = "_v" Then
                            Dim textValueCellv As Cell = New Cell() With {.CellReference = ModExcel_xlsx.GetCellReference(row1, col2)}
                            valueCell = textValueCellv
                            valueCell = ModExcel_xlsx.CellWithValue(valueCell, sourcetblCol.ColumnName, ModExcel_xlsx.ValueType.VT_String)
                            targetSheetData.GetFirstChild(Of Row).AppendChild(valueCell)
                        End If


                        col2 += 1
                    Next
                End If

                row1 += 1 '#### Second Headline - Translation

                ' Row 2 gets the Caption of the same columns, appended to the template's existing
                ' Row whose RowIndex is 2. If that row is missing, First throws, the Catch reports
                ' it, and "" is returned.
                If view_ID > 0 Then
                    col2 = 1
                    For Each sourcetblCol As DataColumn In sourceTbl.Columns
                        If Left(sourcetblCol.ColumnName, 2) = "_v" Then
                            Dim textValueCellv As Cell = New Cell() With {.CellReference = ModExcel_xlsx.GetCellReference(row1, col2)}
                            valueCell = textValueCellv
                            valueCell = ModExcel_xlsx.CellWithValue(valueCell, sourcetblCol.Caption, ModExcel_xlsx.ValueType.VT_String)
                            targetSheetData.Elements(Of Row).Where(Function(r) r.RowIndex.Value = row1).First.AppendChild(valueCell)
                        End If
                        col2 += 1
                    Next
                End If

                For Each sourcetblRow As DataRow In sourceTbl.Rows

                    row1 += 1
                    col2 = 1

                    ' Each data row becomes a new Row element appended after the template's rows.
                    ' Every column of sourceTbl gets a cell, not only the "_v" columns.
                    rowN = New DocumentFormat.OpenXml.Spreadsheet.Row() With {.RowIndex = row1}


                    For Each sourcetblCol As DataColumn In sourceTbl.Columns

                        Dim typeETD As ModExcel_xlsx.ValueType = ModExcel_xlsx.ValueType.VT_String

                        ' The cell type follows the column's .NET type: Boolean, the listed
                        ' numeric types, DateTime and TimeSpan get their own cell types, and every
                        ' other type is written as a string.
                        Select Case sourcetblCol.DataType.ToString
                            Case GetType(Boolean).ToString
                                typeETD = ModExcel_xlsx.ValueType.VT_Boolean
                            Case GetType(Byte).ToString, GetType(Decimal).ToString, GetType(Double).ToString, GetType(Int16).ToString, GetType(Int32).ToString, GetType(Int64).ToString, GetType(SByte).ToString, GetType(Single).ToString, GetType(UInt16).ToString, GetType(UInt32).ToString, GetType(UInt64).ToString
                                typeETD = ModExcel_xlsx.ValueType.VT_Number
                            Case GetType(DateTime).ToString, GetType(TimeSpan).ToString
                                typeETD = ModExcel_xlsx.ValueType.VT_Date
                            Case GetType(String).ToString, GetType(Char).ToString
                                typeETD = ModExcel_xlsx.ValueType.VT_String
                            Case Else
                                typeETD = ModExcel_xlsx.ValueType.VT_String
                        End Select

                        Dim textValueCell As Cell = New Cell() With {.CellReference = ModExcel_xlsx.GetCellReference(row1, col2)}

                        valueCell = textValueCell
                        ' The value is read by column name and written into the cell by
                        ' ModExcel_xlsx.CellWithValue with the chosen type.
                        valueCell = ModExcel_xlsx.CellWithValue(valueCell, sourcetblRow(sourcetblCol.ColumnName), typeETD)

                        rowN.AppendChild(valueCell)

                        col2 += 1
                    Next


                    targetSheetData.AppendChild(rowN)

                Next


                ' The document was opened for editing, so disposing it writes the changes to
                ' fileNamePath. rtn is set only after that has succeeded.
                document.Dispose()

                rtn = fileNamePath

            End If

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try

ErrorHandlerExit:
        ' An export that stopped early still closes the document, so the file is not left open.
        If document IsNot Nothing Then document.Dispose()
        Thread.CurrentThread.CurrentCulture = cultureBev
        Return rtn
    End Function

    ''' <summary>
    ''' In each row, removes the first cell whose reference equals colName plus the row number,
    ''' ignoring case; for example, "b" in row 4 matches "B4". Cells to the right keep their
    ''' references. Returns -99 after the scan, -97 when the sheet has no rows, and -999 on an
    ''' exception. Nothing is saved here.
    ''' </summary>
    Public Shared Function RemoveAColumn(ByRef worksheetPart As WorksheetPart, colName As String) As Integer
        Dim rtn As Integer = -99
        Dim rows As IEnumerable(Of Row)
        Dim cells As IEnumerable(Of Cell)

        Try


            rows = worksheetPart.Worksheet.GetFirstChild(Of SheetData).Elements(Of Row)

            If rows.Count = 0 Then
                Return -97
            End If

            For Each r1 As Row In rows
                Dim rowNumber As Integer = CInt(r1.RowIndex.Value)
                cells = r1.Elements(Of Cell).Where(Function(c) String.Compare(c.CellReference.Value, colName & rowNumber, True) = 0)

                If cells.Count > 0 Then
                    cells.First.Remove()
                End If
            Next
        Catch ex As Exception
            rtn = -999
        End Try
        Return rtn
    End Function

    ''' <summary>
    ''' Same removal as above, on the sheet named sheetName in an already open document. Returns -98
    ''' when no sheet has that name. Exceptions reach the caller, and saving is left to the caller.
    ''' </summary>
    Public Shared Function RemoveAColumn(ByRef document As SpreadsheetDocument, sheetName As String, colName As String) As Integer
        Dim rtn As Integer = -99
        Dim wsPart As WorksheetPart
        Dim foundSheets As IEnumerable(Of Sheet)
        Dim Sheet1ID As String
        Dim rows As IEnumerable(Of Row)
        Dim cells As IEnumerable(Of Cell)

        foundSheets = document.WorkbookPart.Workbook.
            GetFirstChild(Of Sheets).Elements(Of Sheet)().Where(Function(s) s.Name = sheetName)

        If foundSheets.Count = 0 Then
            Return -98
        End If

        Sheet1ID = foundSheets.First.Id.Value
        wsPart = CType(document.WorkbookPart.GetPartById(Sheet1ID),
                   WorksheetPart)

        rows = wsPart.Worksheet.GetFirstChild(Of SheetData).Elements(Of Row)

        If rows.Count = 0 Then
            Return -97
        End If

        For Each r1 As Row In rows
            Dim rowNumber As Integer = CInt(r1.RowIndex.Value)
            cells = r1.Elements(Of Cell).Where(Function(c) String.Compare(c.CellReference.Value, colName & rowNumber, True) = 0)

            If cells.Count > 0 Then
                cells.First.Remove()
            End If
        Next

        Return rtn
    End Function

    ''' <summary>
    ''' Normalises a raw cell value in place for the target type named by DataTypeFullName. DBNull
    ''' becomes 0, "" or 1 Jan 1901 for the listed numeric, string and date types; for other types
    ''' DBNull is kept. Non-blank values are converted when IsNumeric or IsDate accepts them,
    ''' otherwise they fall back to the same defaults. Types not listed are left unchanged.
    ''' </summary>
    Private Sub CheckAndFixValue(ByRef oValue As Object, DataTypeFullName As String)

        Try

            If IsDBNull(oValue) Then
                Select Case DataTypeFullName
                    Case GetType(Single).FullName, GetType(Double).FullName, GetType(Decimal).FullName, GetType(Int16).FullName, GetType(Int32).FullName, GetType(Int64).FullName
                        oValue = 0
                    Case GetType(String).FullName
                        oValue = ""
                    Case GetType(DateTime).FullName
                        oValue = New Date(1901, 1, 1)

                End Select
            Else
                Select Case DataTypeFullName
                    Case GetType(Single).FullName
                        If IsNumeric(oValue) Then
                            oValue = CSng(oValue)
                        Else
                            oValue = 0
                        End If

                    Case GetType(Double).FullName
                        If IsNumeric(oValue) Then
                            oValue = CDbl(oValue)
                        Else
                            oValue = 0
                        End If

                    Case GetType(Decimal).FullName
                        If IsNumeric(oValue) Then
                            oValue = CDec(oValue)
                        Else
                            oValue = 0
                        End If

                    Case GetType(Int16).FullName
                        If IsNumeric(oValue) Then
                            ' All three integer types use CInt, so the resulting value holds an
                            ' Integer whichever integer type is the target.
                            oValue = CInt(oValue)
                        Else
                            oValue = 0
                        End If
                    Case GetType(Int32).FullName
                        If IsNumeric(oValue) Then
                            oValue = CInt(oValue)
                        Else
                            oValue = 0
                        End If

                    Case GetType(Int64).FullName
                        If IsNumeric(oValue) Then
                            oValue = CInt(oValue)
                        Else
                            oValue = 0
                        End If

                    Case GetType(DateTime).FullName
                        If IsDate(oValue) Then
                            oValue = CDate(oValue)
                        Else
                            oValue = New Date(1901, 1, 1)
                        End If
                End Select
            End If

        Catch ex As Exception

            ' A failed conversion is only reported; the caller continues with whatever oValue
            ' holds.
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try


    End Sub

    ''' <summary>
    ''' Asks for an .xlsx save path and returns it, or "" when the dialog is cancelled or fails. The
    ''' extension is added if missing, and overwriting an existing file needs confirmation.
    ''' </summary>
    Private Function GetFileNamePath(DlgTitle As String, DefaultDirectory As String, DefaultFilename As String) As String

        Dim rtn As String = ""

        Try

            Dim dlgS As New SaveFileDialog

            With dlgS
                .AddExtension = True
                .CheckFileExists = False
                .CheckPathExists = True
                .DefaultExt = "xlsx"
                .FileName = DefaultFilename
                .Filter = "Excel file (*.xlsx)|*.xlsx"
                .FilterIndex = 1
                .InitialDirectory = DefaultDirectory
                .OverwritePrompt = True
                If Not String.IsNullOrEmpty(DlgTitle) Then .Title = DlgTitle
            End With


            If dlgS.ShowDialog = DialogResult.OK Then
                rtn = dlgS.FileName
            End If


        Catch ex As Exception
            rtn = ""
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try

        Return rtn

    End Function

    ''' <summary>
    ''' Opens the file at docName for editing, removes colName's cells from the sheet named
    ''' sheetName as the overloads above do, and saves the worksheet. Returns a status text instead
    ''' of a number. The Using block closes the file on every Return.
    ''' </summary>
    Public Shared Function RemoveAColumn(docName As String, sheetName As String, colName As String) As String

        Using document As SpreadsheetDocument = SpreadsheetDocument.Open(docName, True)
            Dim wsPart As WorksheetPart
            Dim foundSheets As IEnumerable(Of Sheet)
            Dim Sheet1ID As String

            foundSheets = document.WorkbookPart.Workbook.
                    GetFirstChild(Of Sheets).Elements(Of Sheet)().Where(Function(s) s.Name = sheetName)

            If foundSheets.Count = 0 Then
                Return sheetName & "doesn't exist"
            End If

            Sheet1ID = foundSheets.First.Id.Value
            wsPart = CType(document.WorkbookPart.GetPartById(Sheet1ID),
                                       WorksheetPart)
            Dim rows As IEnumerable(Of Row)

            rows = wsPart.Worksheet.GetFirstChild(Of SheetData).Elements(Of Row)

            If rows.Count = 0 Then
                Return "Rows doesn't exist"
            End If

            Dim cells As IEnumerable(Of Cell)
            For Each r1 As Row In rows
                Dim rowNumber As Integer = CInt(r1.RowIndex.Value)
                cells = r1.Elements(Of Cell).Where(Function(c) String.Compare(c.CellReference.Value, colName & rowNumber, True) = 0)

                If cells.Count > 0 Then
                    cells.First.Remove()
                End If
            Next

            wsPart.Worksheet.Save()

            Return "Removed Column"
        End Using

    End Function

    ''' <summary>
    ''' Adds a hidden, zero-width entry for the 1-based column columnNumber to the sheet named
    ''' exactly "Sheet1", then saves and closes the file. If the workbook has no sheet with that
    ''' name, nothing changes.
    ''' </summary>
    Sub HideColumn(FileName As String, columnNumber As UInt32)

        Using document As SpreadsheetDocument = SpreadsheetDocument.Open(FileName, True)

            Dim foundSheets As IEnumerable(Of Sheet) = document.WorkbookPart.Workbook.Descendants(Of Sheet)().Where(Function(s) s.Name = "Sheet1")

            If foundSheets.Count = 0 Then Exit Sub

            Dim wsPart As WorksheetPart = CType(document.WorkbookPart.GetPartById(foundSheets.First.Id), WorksheetPart)
            Dim ws As Worksheet = wsPart.Worksheet

            Dim hiddenColumns As Columns = GenerateColumns(columnNumber)
            ' The schema requires cols to follow sheetFormatPr, which is why the element is
            ' inserted right after SheetFormatProperties. A sheet holds one cols element, so where
            ' it has one already the hidden column joins it, ahead of the columns after it.
            Dim sheetColumns As Columns = ws.GetFirstChild(Of Columns)()
            If sheetColumns Is Nothing Then
                ws.InsertAfter(Of Columns)(hiddenColumns, ws.SheetFormatProperties)
            Else
                sheetColumns.InsertBefore(hiddenColumns.GetFirstChild(Of Column)().CloneNode(True), sheetColumns.Elements(Of Column)().FirstOrDefault(Function(c) c.Min.Value > columnNumber))
            End If

            ws.Save()

        End Using
    End Sub

    ''' <summary>
    ''' Builds a cols element holding a single column entry that spans only columnIndex, with width
    ''' 0, a custom width and the hidden flag set, for HideColumn to insert or merge.
    ''' </summary>
    Public Function GenerateColumns(columnIndex As UInt32) As Columns

        Dim columns As New Columns()
        Dim column1 As New Column() With {.Min = columnIndex, .Max = columnIndex, .Width = 0.0, .Hidden = True, .CustomWidth = True}

        columns.Append(column1)

        Return columns

    End Function
End Class
