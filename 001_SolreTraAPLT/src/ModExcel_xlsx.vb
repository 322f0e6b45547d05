Imports System
Imports System.Globalization
Imports System.Linq
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports System.Text.RegularExpressions
Imports System.Data

Friend Module ModExcel_xlsx

#Region "conversion functions"

#Region "cell reference functions"

  ''' <summary>
  ''' Returns "" when the column index is 0 or cannot be converted, so callers must check for an
  ''' empty result.
  ''' </summary>
  Friend Function GetCellReference(ByVal RowIndex As UInt32, ByVal ColumnIndex As UInt32) As String
    Dim sReturn As String = ""

    Try
      'get column name as characters
      Dim sColNm As String = GetColumnName(ColumnIndex)

      If String.IsNullOrEmpty(sColNm) = False Then
        'column name doesn't start with an integer :)
        sReturn = sColNm & RowIndex.ToString
      End If

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
    End Try

    Return sReturn
  End Function

#End Region

#Region "extract worksheet data to a data table"
  'https://www.codeproject.com/articles/742321/working-with-excel-in-csharp-the-openxml-way
  Public Function GetWorksheetData(ByRef SpreadsheetDoc As SpreadsheetDocument, ByRef WkShtPrt As WorksheetPart) As DataTable
    Return GetWorksheetData(SpreadsheetDoc, WkShtPrt, 0, 0)
  End Function
  ''' <summary>
  ''' A limit of 0 means no limit. Rows and columns missing from the sheet become empty DataRow
  ''' entries and empty fields, so table positions match sheet positions.
  ''' </summary>
  Public Function GetWorksheetData(ByRef SpreadsheetDoc As SpreadsheetDocument, ByRef WkShtPrt As WorksheetPart, ByVal MaxRowsToRead As UInt32, ByVal MaxColumnsToRead As UInt32) As DataTable
    Dim dataTableInfo As New DataTable

    Try
      Dim Cnt As Integer = 0

      If SpreadsheetDoc Is Nothing Then
        ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, "SpreadsheetDocument is nothing", False)
      ElseIf WkShtPrt Is Nothing Then
        ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, "WorksheetPart is nothing", False)
      Else
        Dim worksheet As Worksheet = WkShtPrt.Worksheet

        ' A missing worksheet or sheet data gives an empty table instead of an exception.
        If worksheet Is Nothing Then
          worksheet = New Worksheet()
        End If

        Dim sheetData As SheetData = worksheet.GetFirstChild(Of SheetData)()

        If sheetData Is Nothing Then
          sheetData = New SheetData()
        End If

        Dim currentiRowIndex As Integer = 0
        Dim maxColumn As UInt32
        Dim maxRows As UInt32

        If MaxColumnsToRead = 0UI Then
          maxColumn = UInt32.MaxValue
        Else
          maxColumn = MaxColumnsToRead
        End If

        If MaxRowsToRead = 0UI Then
          maxRows = UInt32.MaxValue
        Else
          maxRows = MaxRowsToRead
        End If

        'iterate over rows
        Dim row As Row = sheetData.GetFirstChild(Of Row)()
        ' Gap rows added for missing row numbers count toward maxRows as well.
        Do While row IsNot Nothing AndAlso currentiRowIndex < maxRows
          Dim newRow As DataRow
          newRow = dataTableInfo.NewRow()

          'start a new column index
          Dim currentiColumnIndex As Integer = 0

          'if row index != expected, create rows 'til index is reached
          If (currentiRowIndex + 1) = row.RowIndex.Value Then

            Dim cell As Cell = row.GetFirstChild(Of Cell)()

            'iterate over columns
            Do While cell IsNot Nothing AndAlso currentiColumnIndex < maxColumn

              'Adding columns if column index does not exist on DataTable
              If (currentiColumnIndex + 1) > dataTableInfo.Columns.Count Then
                Dim col As DataColumn
                col = New System.Data.DataColumn(currentiColumnIndex.ToString)
                col.Caption = GetColumnName(CUInt(currentiColumnIndex + 1))
                dataTableInfo.Columns.Add(col)
              End If

              ' A cell is consumed when its column matches or when it has no reference. Otherwise the
              ' field stays empty and the same cell is tested against the next column.
              If cell.CellReference Is Nothing OrElse GetColRowIdx(cell.CellReference).ColumnIdx = currentiColumnIndex + 1 Then
                'have to use the column name as the actual name of a data column
                newRow(currentiColumnIndex.ToString) = GetCellValue(SpreadsheetDoc.WorkbookPart, cell)

                'move on to next cell in row
                cell = cell.NextSibling(Of Cell)()
              End If

              'move on to next column
              currentiColumnIndex += 1
            Loop

            'move on to nex row
            row = row.NextSibling(Of Row)()
          End If

          'now all columns have been added to the row add it in one go
          dataTableInfo.Rows.Add(newRow)

          currentiRowIndex += 1

          'Add here all possibility for user to cancel load
          Cnt = Cnt + 1
          ' The counter is reset after 101 rows, so the form handles pending messages about every
          ' 101 rows during long loads.
          If Cnt > 100 Then
            Application.DoEvents()
            Cnt = 0
          End If
        Loop
      End If

    Catch ex As Exception
      ' On an exception the rows read so far are still returned.
      ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
    End Try

    Return dataTableInfo
  End Function

#End Region

#Region "extract row and column index from cell reference"
  Friend Function GetColumnName(ByVal ColumnIndex As UInt32) As String
    Dim sReturn As String = ""

    Try
      'see: https://stackoverflow.com/questions/181596/how-to-convert-a-column-number-e-g-127-into-an-excel-column-e-g-aa
      Dim dividend As Integer = CInt(ColumnIndex)
      Dim columnName As String = ""

      While dividend > 0
        Dim modulo As Integer = (dividend - 1) Mod 26
        columnName = Convert.ToChar(65 + modulo).ToString & columnName
        ' dividend - modulo is always 26k+1. The /26 division gives k plus 1/26, and CInt rounds
        ' that down to k.
        dividend = CInt((dividend - modulo) / 26)
      End While

      sReturn = columnName

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
    End Try

    Return sReturn
  End Function
  Friend Function GetColRowIdx(ByVal CellRef As String) As ColRowIdx
    Dim colRow As ColRowIdx = New ColRowIdx()

    Try
      ' The pattern is not anchored, so it takes the first letters-then-digits run. "$B$3" yields
      ' column B and row 3.
      Dim regexColRow As Match = Regex.Match(UCase(CellRef), "([A-Z]+)([0-9]+)", RegexOptions.IgnoreCase)

      If regexColRow.Success = False Then
        GoTo ExitTheFunction
      End If

      '11.03.2021: add next line!!!! (throws overflow exception when CellRef is a Zelle)
      colRow.ColumnIdx = GetColumnIndex(regexColRow.Groups(1).Value)
      ' A zero column marks a failed parse. Both fields stay 0 and callers must treat 0 as not
      ' found.
      If colRow.ColumnIdx = 0 Then
        ' Ooops, CellRef was a C E L L addr Not in the iQ4 format!!!
        GoTo ExitTheFunction
      End If
      ' A failed parse, such as a row number too large for UInteger, leaves RowIdx at 0.
      UInteger.TryParse(regexColRow.Groups(2).Value, colRow.RowIdx)

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
    End Try

ExitTheFunction:

    Return colRow
  End Function
  Friend Function GetColumnIndex(ByVal ColumnName As String) As UInt32
    Dim uiReturn As UInt32 = 0

    Try
      Dim columnNum As UInt32 = 0
      Dim mulitiplier As Integer = 0

      'columns simply start a 'A', 'B', 'C', etc
      'A is like 1, B is like 2 so it's Base 26...but it's alpha as opposed to numeric but it's still just counting in Base 26
      'reverse it so that it's like the right most is 1, the next is 10, on up in multiples of 26
      For Each colChar As Char In UCase(ColumnName).Reverse()
        'A starts at 65 so subtract 64 to get a cheap 1 based index
        'multiply by the multiple
        columnNum += CUInt((Asc(colChar) - 64) * Math.Pow(26, mulitiplier))
        mulitiplier += 1
      Next

      uiReturn = columnNum

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
    End Try

    Return uiReturn
  End Function
#End Region

#Region "read cell value"
  Friend Function GetCellValue(ByRef WkBPrt As WorkbookPart, ByRef CellRef As Cell) As String
    Dim sReturn As String = ""

    Try
      'shared string values are located in their own part so they need to be resolved
      Dim value As String = CellRef.InnerText

      If CellRef.DataType Is Nothing Then
        'cell type (data type) is not in cell (Attribute)
        sReturn = value
      Else
        ' InnerText stays the result for inline strings and for unhandled types.
        sReturn = value
        'take the cell value text if there is one
        If Not CellRef.CellValue Is Nothing Then
          value = CellRef.CellValue.Text
        End If

        Select Case CellRef.DataType.Value
          Case CellValues.SharedString
            Dim part As SharedStringTablePart = WkBPrt.GetPartsOfType(Of SharedStringTablePart)().FirstOrDefault()
            If part IsNot Nothing Then
              ' The cell value is a zero-based index into the shared string table. Without that
              ' part, the raw index text is returned.
              sReturn = part.SharedStringTable.ElementAt(Integer.Parse(value)).InnerText
            End If
          Case CellValues.Boolean
            ' Any text except "0" counts as true. The result is "True" or "False", not "1" or "0".
            sReturn = If(value <> "0", True, False).ToString
          Case CellValues.InlineString
            'to be determined
            Debug.Assert(False)
          Case CellValues.Number
            'eg 200.000000
            sReturn = value
          Case CellValues.String
            'text (already fix already)
            sReturn = value
          Case Else
            'Ooops, missing a CellValue --> Implement it!!!
            MsgBox("Upps, what to do for CellValue '" & CellRef.DataType.Value.ToString & "' in cell '" & CellRef.CellReference.ToString & "'")
        End Select
      End If

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
    End Try

    Return sReturn
  End Function
#End Region

#Region "write something to a cell function"

  ''' <summary>
  ''' Returns Nothing on failure. The old content of WksCell may already be removed by then.
  ''' </summary>
  Friend Function CellWithValue(ByRef WksCell As Cell, ByVal Value As Object, ByVal VType As ValueType) As Cell
    Dim bOK As Boolean = True
    Dim Cll As Cell = Nothing

    Try
      Dim CellVType As CellValues = CellValues.Boolean
      Dim CellVStr As String = ""

      'delete cell content
      If WksCell.InlineString IsNot Nothing Then
        WksCell.InlineString.Remove()
      End If

      If WksCell.CellValue IsNot Nothing Then
        WksCell.CellValue.Remove()
      End If

      'remove formula
      If WksCell.CellFormula IsNot Nothing Then
        WksCell.CellFormula.Remove()
      End If

      'Values type to determine
      Select Case VType
        Case ValueType.VT_Boolean
          CellVType = CellValues.Boolean
          Select Case CType(Value, Boolean)
            Case False
              CellVStr = 0.ToString
            ' bOK is always True here, so this branch handles True.
            Case bOK
              CellVStr = 1.ToString
          End Select
        Case ValueType.VT_Date
          CellVType = CellValues.Date
          'Conversion DateTime --> ISO 8601 String!!!
          CellVStr = CType(Value, Date).ToString("s", CultureInfo.InvariantCulture)
        Case ValueType.VT_Number
          If IsNumeric(Value) = True Then
            CellVStr = CType(Value, Double).ToString(CultureInfo.InvariantCulture)
            CellVType = CellValues.Number
          Else
            CellVStr = Value.ToString
            CellVType = CellValues.InlineString
          End If
        Case Else
          CellVType = CellValues.InlineString
          CellVStr = Value.ToString
      End Select

      Select Case CellVType
        Case CellValues.Boolean
          WksCell.DataType = CellVType
          WksCell.CellValue = New CellValue(CellVStr)

        Case CellValues.Number, CellValues.Date
          WksCell.DataType = CellVType
          WksCell.CellValue = New CellValue(CellVStr)

        Case CellValues.InlineString
          WksCell.DataType = CellVType
          WksCell.InlineString = New InlineString(New Text(CellVStr))

        Case Else
          ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, "Don't know what to do for CellValue (DataType) '" & CellVType.ToString & "'", False)
          GoTo ExitTheFunction
      End Select

      Cll = WksCell

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
    End Try

ExitTheFunction:

    Return Cll
  End Function

#End Region

#End Region

#Region "Definitions"

#Region "enumerations"

  ''' <summary>
  ''' VT_String and any other value are written as inline strings.
  ''' </summary>
  Friend Enum ValueType
    VT_String
    VT_Boolean
    VT_Date
    VT_Number
  End Enum

#End Region

#Region "structures"
  ''' <summary>
  ''' Both fields default to 0, and 0 means the value was not found.
  ''' </summary>
  Friend Structure ColRowIdx
    Public ColumnIdx As UInt32    'Note: Column indexes start at 1!!!
    Public RowIdx As UInt32       'Row indexes start at 1!!!
  End Structure
#End Region

#End Region

End Module
