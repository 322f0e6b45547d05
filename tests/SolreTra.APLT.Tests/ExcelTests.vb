Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports SolreTra.APLT
Imports Xunit

''' <summary>The device list's Excel export and import (.xlsx), with the worksheet picker.</summary>
<Collection("app")>
Public Class ExcelTests
    Implements IDisposable
    Private ReadOnly f As AppFixture

    Public Sub New(fixture As AppFixture)
        f = fixture
        ' The templates of the README's install, in the all-users folder that the window names after the test host here.
        AppFixture.CopyFolder(Path.Combine(AppFixture.InstalledAppFolder, "Templates"), f.Ui(Function() ModMain.pInitSettings.GetTemplatePath()))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseDialogs(f)
    End Sub

    ''' <summary>Rewrites entries of a workbook (a late-bound zip update): each named entry's text through its change; a name not in it is added.</summary>
    Private Shared Sub EditWorkbook(file As String, ParamArray edits As (name As String, change As Func(Of String, String))())
        Dim compression As Assembly = Assembly.Load("System.IO.Compression, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089")
        Using stream As New FileStream(file, FileMode.Open)
            Dim zip As Object = Activator.CreateInstance(compression.GetType("System.IO.Compression.ZipArchive"), stream, [Enum].ToObject(compression.GetType("System.IO.Compression.ZipArchiveMode"), 2))
            For Each edit In edits
                Dim entry As Object = zip.GetEntry(edit.name)
                Dim text As String = ""
                If entry IsNot Nothing Then
                    Using reader As New StreamReader(CType(entry.Open(), Stream)) : text = reader.ReadToEnd() : End Using
                    entry.Delete()
                End If
                Using writer As New StreamWriter(CType(zip.CreateEntry(edit.name).Open(), Stream)) : writer.Write(edit.change(text)) : End Using
            Next
            zip.Dispose()
        End Using
    End Sub

    ''' <summary>Adds a second worksheet ("Notes", first in the tab order) to a workbook.</summary>
    Private Shared Sub AddNotesSheet(file As String)
        EditWorkbook(file,
            ("[Content_Types].xml", Function(t) t.Replace("</Types>", "<Override PartName=""/xl/worksheets/notes.xml"" ContentType=""application/vnd.openxmlformats-officedocument.spreadsheetml.worksheet+xml""/></Types>")),
            ("xl/_rels/workbook.xml.rels", Function(t) t.Replace("</Relationships>", "<Relationship Id=""rIdNotes"" Type=""http://schemas.openxmlformats.org/officeDocument/2006/relationships/worksheet"" Target=""worksheets/notes.xml""/></Relationships>")),
            ("xl/workbook.xml", Function(t) Text.RegularExpressions.Regex.Replace(t, "<(\w+:)?sheets>", "$0<$1sheet xmlns:r=""http://schemas.openxmlformats.org/officeDocument/2006/relationships"" name=""Notes"" sheetId=""9"" r:id=""rIdNotes""/>")),
            ("xl/worksheets/notes.xml", Function(t) "<worksheet xmlns=""http://schemas.openxmlformats.org/spreadsheetml/2006/main""><sheetData><row r=""1""><c r=""A1"" t=""str""><v>notes</v></c></row></sheetData></worksheet>"))
    End Sub

    ''' <summary>Takes the cell references (the optional r attribute) off the cells of row 3 and below, the data rows.</summary>
    Private Shared Sub DropDataCellReferences(file As String)
        EditWorkbook(file, ("xl/worksheets/sheet1.xml", Function(sheet) Text.RegularExpressions.Regex.Replace(sheet, "<(\w+:)?row\b[^>]*?\br=""(\d+)""[^>]*?(/>|>.*?</(\w+:)?row>)",
            Function(m) If(CInt(m.Groups(2).Value) < 3, m.Value, Text.RegularExpressions.Regex.Replace(m.Value, "(<(\w+:)?c\b[^>]*?)\s+r=""[A-Z]+\d+""", "$1")),
            Text.RegularExpressions.RegexOptions.Singleline)))
    End Sub

    Private Function DeviceNames() As String
        Return f.Ui(Function() String.Join(",", f.DeviceList.Utils_DS.DeviceList.Select("ControllerNumber = 77").Select(Function(r) r("DeviceName").ToString)))
    End Function

    ''' <summary>Connected to the controller stand-in (the device list as a user sees it, step 1), the user exports a list holding AHU-77 to the file; the row is then removed.</summary>
    Private Sub ExportAHU77(file As String)
        f.Ui(Sub()
                 f.Main.rabBluetooth.Checked = True
                 f.Main.btnNext.PerformClick()
             End Sub)
        Assert.True(f.WaitFor(Function() ModMain.p_ConnectionStatus = 1 AndAlso f.Main.lblTitle.Text.EndsWith("Connected"), 60))
        f.Ui(Sub()
                 Dim row = f.DeviceList.Utils_DS.DeviceList.NewDeviceListRow()
                 row.ControllerNumber = 77 : row.MACAddress = 77 : row.InstanceNumber = 7077 : row.DeviceName = "AHU-77"
                 f.DeviceList.Utils_DS.DeviceList.AddDeviceListRow(row)
             End Sub)

        Post(f, Sub() f.DeviceList.tsbExport.PerformClick())
        Dim export = WaitForm(Of FrmExportExcel)(f)
        f.Ui(Sub()
                 export.txtFilename.Text = file
                 export.cmbType.SelectedIndex = 0
             End Sub)
        Post(f, Sub() export.btnOK.PerformClick())
        Assert.True(f.WaitFor(Function() IO.File.Exists(file) AndAlso Not export.UseWaitCursor AndAlso export.Cursor Is Cursors.Default, 30))
        f.Ui(Sub()
                 export.DialogResult = DialogResult.Cancel
                 f.DeviceList.Utils_DS.DeviceList.Rows.Remove(f.DeviceList.Utils_DS.DeviceList.Select("ControllerNumber = 77").Single())
             End Sub)
        Assert.Equal("", DeviceNames())
    End Sub

    ''' <summary>The user imports the file (the device list's Import) as the first template; the worksheet picker opens next.</summary>
    Private Function StartImport(file As String) As frmImportExcel
        Post(f, Sub() f.DeviceList.tsbImport.PerformClick())
        Dim import = WaitForm(Of frmImportExcel)(f)
        f.Ui(Sub()
                 import.txtFilename.Text = file
                 import.cmbType.SelectedIndex = 0
             End Sub)
        Post(f, Sub() import.btnOK.PerformClick())
        Return import
    End Function

    ''' <summary>The user picks the second worksheet: AHU-77 is back in the list; then it is removed, and the user steps back to the start.</summary>
    Private Sub ImportTheSecondSheetAndStepBack(import As frmImportExcel, picker As frm_ExcelWksSelect)
        f.Ui(Sub()
                 picker.TabControl_WorkSheets.SelectedIndex = 1
                 picker.Button_OK.PerformClick()
             End Sub)
        Assert.True(f.WaitFor(Function() import.picResult.Visible, 30))
        Assert.Equal("AHU-77", DeviceNames())
        f.Ui(Sub()
                 import.DialogResult = DialogResult.Cancel
                 f.DeviceList.Utils_DS.DeviceList.Rows.Remove(f.DeviceList.Utils_DS.DeviceList.Select("ControllerNumber = 77").Single())
                 f.Main.btnPrevious.PerformClick()
             End Sub)
        Assert.True(f.WaitFor(Function() f.Main.ntabMain.SelectedTab Is f.Main.tpgStep0 AndAlso ModMain.p_ConnectionStatus = 0, 30))
    End Sub

    <Fact>
    Public Sub ExportsAndImportsTheDeviceListWithTheWorksheetPicker()
        Dim file As String = TempFile(".xlsx")
        ExportAHU77(file)
        AddNotesSheet(file)
        Dim import = StartImport(file)
        Dim picker = WaitForm(Of frm_ExcelWksSelect)(f)
        Assert.Equal("Notes,FC_List_01", f.Ui(Function() String.Join(",", picker.TabControl_WorkSheets.TabPages.Cast(Of TabPage).Select(Function(p) p.Text))))
        ImportTheSecondSheetAndStepBack(import, picker)
    End Sub

    <Fact>
    Public Sub ImportsAWorkbookWhoseDataCellsHaveNoReference()
        Dim file As String = TempFile(".xlsx")
        ExportAHU77(file)
        DropDataCellReferences(file)
        AddNotesSheet(file)
        Dim import = StartImport(file)
        Dim picker = WaitForm(Of frm_ExcelWksSelect)(f)
        ' The sheet's preview shows the data cells in their columns.
        Assert.Contains("AHU-77", f.Ui(Function() CType(picker.TabControl_WorkSheets.TabPages(1).Controls.OfType(Of DataGridView)().Single().DataSource, DataTable).Rows(2).ItemArray.Select(Function(v) v.ToString).ToArray()))
        ImportTheSecondSheetAndStepBack(import, picker)
    End Sub

    <Fact>
    Public Sub ImportsASheetWithANoteInAColumnWithoutHeading()
        Dim file As String = TempFile(".xlsx")
        ExportAHU77(file)
        ' The user writes a note beside the data row, in a column whose heading cells are blank.
        EditWorkbook(file, ("xl/worksheets/sheet1.xml", Function(sheet) Text.RegularExpressions.Regex.Replace(sheet, "(<(\w+:)?row\b[^>]*?\br=""3"".*?)(</(\w+:)?row>)",
            "$1<$4c r=""Z3"" t=""str""><$4v>note</$4v></$4c>$3", Text.RegularExpressions.RegexOptions.Singleline)))
        AddNotesSheet(file)
        ImportTheSecondSheetAndStepBack(StartImport(file), WaitForm(Of frm_ExcelWksSelect)(f))
    End Sub
End Class
