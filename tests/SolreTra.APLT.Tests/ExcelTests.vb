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

    ''' <summary>Adds a second worksheet ("Notes", first in the tab order) to a workbook: a late-bound zip update.</summary>
    Private Shared Sub AddNotesSheet(file As String)
        Dim compression As Assembly = Assembly.Load("System.IO.Compression, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089")
        Using stream As New FileStream(file, FileMode.Open)
            Dim zip As Object = Activator.CreateInstance(compression.GetType("System.IO.Compression.ZipArchive"), stream, [Enum].ToObject(compression.GetType("System.IO.Compression.ZipArchiveMode"), 2))
            Dim edit = Sub(name As String, change As Func(Of String, String))
                           Dim entry As Object = zip.GetEntry(name)
                           Dim text As String
                           Using reader As New StreamReader(CType(entry.Open(), Stream)) : text = reader.ReadToEnd() : End Using
                           entry.Delete()
                           Using writer As New StreamWriter(CType(zip.CreateEntry(name).Open(), Stream)) : writer.Write(change(text)) : End Using
                       End Sub
            edit("[Content_Types].xml", Function(t) t.Replace("</Types>", "<Override PartName=""/xl/worksheets/notes.xml"" ContentType=""application/vnd.openxmlformats-officedocument.spreadsheetml.worksheet+xml""/></Types>"))
            edit("xl/_rels/workbook.xml.rels", Function(t) t.Replace("</Relationships>", "<Relationship Id=""rIdNotes"" Type=""http://schemas.openxmlformats.org/officeDocument/2006/relationships/worksheet"" Target=""worksheets/notes.xml""/></Relationships>"))
            edit("xl/workbook.xml", Function(t) Text.RegularExpressions.Regex.Replace(t, "<(\w+:)?sheets>", "$0<$1sheet xmlns:r=""http://schemas.openxmlformats.org/officeDocument/2006/relationships"" name=""Notes"" sheetId=""9"" r:id=""rIdNotes""/>"))
            Using writer As New StreamWriter(CType(zip.CreateEntry("xl/worksheets/notes.xml").Open(), Stream))
                writer.Write("<worksheet xmlns=""http://schemas.openxmlformats.org/spreadsheetml/2006/main""><sheetData><row r=""1""><c r=""A1"" t=""str""><v>notes</v></c></row></sheetData></worksheet>")
            End Using
            zip.Dispose()
        End Using
    End Sub

    Private Function DeviceNames() As String
        Return f.Ui(Function() String.Join(",", f.DeviceList.Utils_DS.DeviceList.Select("ControllerNumber = 77").Select(Function(r) r("DeviceName").ToString)))
    End Function

    <Fact>
    Public Sub ExportsAndImportsTheDeviceListWithTheWorksheetPicker()
        Dim file As String = TempFile(".xlsx")
        ' The device list as a user sees it: connected to the controller stand-in (step 1).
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
        f.Ui(Sub() export.DialogResult = DialogResult.Cancel)

        AddNotesSheet(file)
        f.Ui(Sub() f.DeviceList.Utils_DS.DeviceList.Rows.Remove(f.DeviceList.Utils_DS.DeviceList.Select("ControllerNumber = 77").Single()))
        Assert.Equal("", DeviceNames())

        Post(f, Sub() f.DeviceList.tsbImport.PerformClick())
        Dim import = WaitForm(Of frmImportExcel)(f)
        f.Ui(Sub()
                 import.txtFilename.Text = file
                 import.cmbType.SelectedIndex = 0
             End Sub)
        Post(f, Sub() import.btnOK.PerformClick())
        Dim picker = WaitForm(Of frm_ExcelWksSelect)(f)
        Assert.Equal("Notes,FC_List_01", f.Ui(Function() String.Join(",", picker.TabControl_WorkSheets.TabPages.Cast(Of TabPage).Select(Function(p) p.Text))))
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

    ''' <summary>Takes the cell references (the optional r attribute) off the cells of row 3 and below, the data rows.</summary>
    Private Shared Sub DropDataCellReferences(file As String)
        Dim compression As Assembly = Assembly.Load("System.IO.Compression, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089")
        Using stream As New FileStream(file, FileMode.Open)
            Dim zip As Object = Activator.CreateInstance(compression.GetType("System.IO.Compression.ZipArchive"), stream, [Enum].ToObject(compression.GetType("System.IO.Compression.ZipArchiveMode"), 2))
            Dim entry As Object = zip.GetEntry("xl/worksheets/sheet1.xml")
            Dim sheet As String
            Using reader As New StreamReader(CType(entry.Open(), Stream)) : sheet = reader.ReadToEnd() : End Using
            entry.Delete()
            sheet = Text.RegularExpressions.Regex.Replace(sheet, "<(\w+:)?row\b[^>]*?\br=""(\d+)""[^>]*?(/>|>.*?</(\w+:)?row>)",
                Function(m) If(CInt(m.Groups(2).Value) < 3, m.Value, Text.RegularExpressions.Regex.Replace(m.Value, "(<(\w+:)?c\b[^>]*?)\s+r=""[A-Z]+\d+""", "$1")),
                Text.RegularExpressions.RegexOptions.Singleline)
            Using writer As New StreamWriter(CType(zip.CreateEntry("xl/worksheets/sheet1.xml").Open(), Stream)) : writer.Write(sheet) : End Using
            zip.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub ImportsAWorkbookWhoseDataCellsHaveNoReference()
        Dim file As String = TempFile(".xlsx")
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
        Assert.True(f.WaitFor(Function() IO.File.Exists(file) AndAlso export.Cursor Is Cursors.Default, 30))
        f.Ui(Sub()
                 export.DialogResult = DialogResult.Cancel
                 f.DeviceList.Utils_DS.DeviceList.Rows.Remove(f.DeviceList.Utils_DS.DeviceList.Select("ControllerNumber = 77").Single())
             End Sub)
        DropDataCellReferences(file)
        AddNotesSheet(file)

        Post(f, Sub() f.DeviceList.tsbImport.PerformClick())
        Dim import = WaitForm(Of frmImportExcel)(f)
        f.Ui(Sub()
                 import.txtFilename.Text = file
                 import.cmbType.SelectedIndex = 0
             End Sub)
        Post(f, Sub() import.btnOK.PerformClick())
        Dim picker = WaitForm(Of frm_ExcelWksSelect)(f)
        ' The sheet's preview shows the data cells in their columns.
        Assert.Contains("AHU-77", f.Ui(Function() CType(picker.TabControl_WorkSheets.TabPages(1).Controls.OfType(Of DataGridView)().Single().DataSource, DataTable).Rows(2).ItemArray.Select(Function(v) v.ToString).ToArray()))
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
End Class
