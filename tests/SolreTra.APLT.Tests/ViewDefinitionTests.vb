Imports System.IO
Imports System.Data
Imports System.Reflection
Imports System.Windows.Forms
Imports SolreTra.APLT
Imports Xunit

''' <summary>
''' Answers the program's modal dialogs as a user does: the click that opens one is posted to the
''' UI thread, the test then fills and closes the dialog (Mono's own file dialog and message box).
''' </summary>
Friend Module UiDialogs
    ''' <summary>
    ''' These flags reach the private instance fields of the WinForms dialog classes, which the
    ''' helpers below read by reflection.
    ''' </summary>
    Private Const Hidden As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance

    ''' <summary>
    ''' BeginInvoke queues the action on the main window's UI thread and returns at once; any action
    ''' that opens a modal dialog must go this way so the test thread can find and answer it.
    ''' </summary>
    Friend Sub Post(f As AppFixture, action As Action)
        f.Main.BeginInvoke(action)
    End Sub

    ''' <summary>
    ''' Polls Application.OpenForms for up to 30 s; the lambda stores each match in found, so the
    ''' form seen by the last successful poll is the one returned, and a timeout fails with "No
    ''' &lt;type&gt; opened".
    ''' </summary>
    Friend Function WaitForm(Of T As Form)(f As AppFixture) As T
        Dim found As T = Nothing
        Assert.True(f.WaitFor(Function()
                                  found = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(x) x.Visible)
                                  Return found IsNot Nothing
                              End Function, 30), "No " & GetType(T).Name & " opened")
        Return found
    End Function

    ''' <summary>Closes the open message box with the answer and returns its text.</summary>
    Friend Function AnswerMessage(f As AppFixture, answer As DialogResult) As String
        Dim box As Form = Nothing
        Assert.True(f.WaitFor(Function()
                                  ' The message box form is matched by its type name, and only
                                  ' while visible, so a box that is already closing is not
                                  ' answered again.
                                  box = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(x) x.GetType().Name = "MessageBoxForm" AndAlso x.Visible)
                                  Return box IsNot Nothing
                              End Function, 30), "No message box opened")
        Return f.Ui(Function()
                        ' The text comes from a private field; if the field does not exist,
                        ' GetField returns Nothing and the call throws.
                        Dim text As String = CStr(box.GetType().GetField("msgbox_text", Hidden).GetValue(box))
                        ' Setting DialogResult on a modal form closes it and hands that value back
                        ' to the code that showed the box.
                        box.DialogResult = answer
                        Return text
                    End Function)
    End Function

    ''' <summary>Types the path into the open file dialog and presses its Open/Save button.</summary>
    Friend Sub AnswerFile(f As AppFixture, dialog As FileDialog, path As String)
        ' The dialog's own form is read from a private CommonDialog field; it becomes visible once
        ' the posted click has reached ShowDialog, which the wait below detects.
        Dim form As Form = CType(GetType(CommonDialog).GetField("form", Hidden).GetValue(dialog), Form)
        Assert.True(f.WaitFor(Function() form.Visible, 30), "The file dialog did not open")
        f.Ui(Sub()
                 ' The path is typed into the name box and the Open/Save button is clicked, as a
                 ' user would do.
                 CType(GetType(FileDialog).GetField("fileNameComboBox", Hidden).GetValue(dialog), ComboBox).Text = path
                 CType(GetType(FileDialog).GetField("openSaveButton", Hidden).GetValue(dialog), Button).PerformClick()
             End Sub)
    End Sub

    ''' <summary>Closes what a failed test left open: message boxes, file dialogs, forms over the main window.</summary>
    Friend Sub CloseDialogs(f As AppFixture)
        ' This makes at most five rounds, each closing the most recently opened visible modal form
        ' other than the main window; stacked dialogs therefore close from the top down.
        For i As Integer = 1 To 5
            Dim top As Form = f.Ui(Function() Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(x) x.Visible AndAlso x IsNot f.Main AndAlso x.Modal))
            If top Is Nothing Then Exit Sub
            ' Posted: a form may ask on closing (save changes?), the next round answers that box.
            Post(f, Sub() top.DialogResult = DialogResult.Cancel)
            ' The 300 ms pause lets the posted close, and any question it raises, appear before
            ' the next round looks again.
            Threading.Thread.Sleep(300)
        Next
    End Sub

    Friend Function TempFile(extension As String) As String
        ' A GUID in "N" format (32 hex digits, no dashes) keeps names unique across tests; the
        ' files are not deleted here.
        Return Path.Combine(Path.GetTempPath(), "aplt-" & Guid.NewGuid().ToString("N") & extension)
    End Function
End Module

''' <summary>
''' Administration ▸ View definition: views and their columns, XML export/import, CCT attribute
''' templates, MAP templates and the attribute browser.
''' </summary>
<Collection("app")>
Public Class ViewDefinitionTests
    Implements IDisposable
    Private ReadOnly f As AppFixture

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseDialogs(f)
    End Sub

    Public Sub New(fixture As AppFixture)
        f = fixture
    End Sub

    ''' <summary>
    ''' Posted because the view definition form is modal; the form found by WaitForm is returned.
    ''' </summary>
    Private Function Open() As FrmViewDefinition
        Post(f, Sub() f.Main.mnuAdminViewDefinition.PerformClick())
        Return WaitForm(Of FrmViewDefinition)(f)
    End Function

    ''' <summary>
    ''' Closes the form with Cancel and waits up to 30 s for disposal, so the next test finds no
    ''' leftover FrmViewDefinition.
    ''' </summary>
    Private Sub CancelAndWait(vd As FrmViewDefinition)
        f.Ui(Sub() vd.btnCancel.PerformClick())
        Assert.True(f.WaitFor(Function() vd.IsDisposed, 30))
    End Sub

    ''' <summary>
    ''' Add, name and Save run in one UI call; the new view's ID is then found and selected through
    ''' PickView.
    ''' </summary>
    Private Function AddView(vd As FrmViewDefinition, name As String) As Integer
        f.Ui(Sub()
                 vd.tsbView_Add.PerformClick()
                 vd.txtView_Name.Text = name
                 vd.tsbView_Save.PerformClick()
             End Sub)
        Return PickView(vd, name)
    End Function

    ''' <summary>The user picks the (last) view of that name in the grid.</summary>
    Private Function PickView(vd As FrmViewDefinition, name As String) As Integer
        Return f.Ui(Function()
                        ' The name is used as a LIKE pattern, so a trailing "*" matches a prefix;
                        ' Last takes the latest row in table order, which is the newest when names
                        ' repeat, and it throws when nothing matches.
                        Dim id As Integer = CInt(vd.RefData_DS.tView.Select("Name LIKE '" & name & "'").Last()("ID"))
                        ' Single requires exactly one grid row bound to that ID.
                        Dim row = vd.dgvView.Rows.Cast(Of DataGridViewRow).Single(Function(r) CType(r.DataBoundItem, DataRowView)("ID").Equals(id))
                        ' Setting CurrentCell moves the grid's position to the row; the selection
                        ' is then cleared so that only this row is selected for the toolbar
                        ' actions.
                        vd.dgvView.CurrentCell = row.Cells(0)
                        vd.dgvView.ClearSelection()
                        row.Selected = True
                        Return id
                    End Function)
    End Function

    Private Function ViewNames(vd As FrmViewDefinition) As String()
        ' Select with no filter returns the current rows only, so deleted views are not counted.
        Return f.Ui(Function() vd.RefData_DS.tView.Select().Select(Function(r) r("Name").ToString).ToArray)
    End Function

    <Fact>
    Public Sub AddsEditsSavesAndDeletesAView()
        Dim vd = Open()
        ' The returned ID identifies the same row after the rename and the delete.
        Dim id As Integer = AddView(vd, "Test view")
        f.Ui(Sub()
                 vd.tsbView_Edit.PerformClick()
                 vd.txtView_Name.Text = "Renamed view"
                 vd.tsbView_Save.PerformClick()
             End Sub)
        Assert.Equal("Renamed view", f.Ui(Function() vd.RefData_DS.tView.FindByID(id).Name))

        ' Posted, because the delete asks for confirmation in a modal box.
        Post(f, Sub() vd.tsbView_Delete.PerformClick())
        Assert.Contains("delete the selected view", AnswerMessage(f, DialogResult.Yes))
        ' The row is removed after the box returns on the UI thread, so the test polls for it
        ' rather than checking at once.
        Assert.True(f.WaitFor(Function() vd.RefData_DS.tView.FindByID(id) Is Nothing, 10))
        CancelAndWait(vd)
    End Sub

    <Fact>
    Public Sub ExportsAndImportsViewsAsXml()
        Dim file As String = TempFile(".xml")
        Dim vd = Open()
        AddView(vd, "Exported view")
        Post(f, Sub() vd.tsbView_Export.PerformClick())
        AnswerFile(f, vd.SaveFileDialog, file)
        Assert.Contains("successfully", AnswerMessage(f, DialogResult.OK))
        Assert.Contains("Exported view", IO.File.ReadAllText(file))

        Post(f, Sub() vd.tsbView_Import.PerformClick())
        AnswerFile(f, vd.OpenFileDialog, file)
        Assert.Contains("successfully", AnswerMessage(f, DialogResult.OK))
        ' An import adds rows instead of replacing them, so the exported view now exists twice.
        Assert.Equal(2, ViewNames(vd).Count(Function(n) n = "Exported view"))
        CancelAndWait(vd)
    End Sub

    <Fact>
    Public Sub RefusesAnXmlFileThatIsNoViewExport()
        Dim file As String = TempFile(".xml")
        ' The root is not a view export, although the file carries a tView element with an ID.
        IO.File.WriteAllText(file, "<Other><tView><ID>5</ID></tView></Other>")
        Dim vd = Open()
        Dim before As Integer = ViewNames(vd).Length
        Post(f, Sub() vd.tsbView_Import.PerformClick())
        AnswerFile(f, vd.OpenFileDialog, file)
        Assert.Contains("IS NOT valid", AnswerMessage(f, DialogResult.OK))
        ' An unchanged count shows that nothing from the refused file was added.
        Assert.Equal(before, ViewNames(vd).Length)
        CancelAndWait(vd)
    End Sub

    ''' <summary>Imports a CCT attribute template with one selected attribute (AV 1331, property 85).</summary>
    Private Sub ImportCCTTemplate(vd As FrmViewDefinition)
        ' The template holds two attributes, and only the one marked selected='true' should become
        ' a column.
        Dim file As String = TempFile(".xml")
        IO.File.WriteAllText(file,
            "<Template xmlns='urn:cct'><Attributes>" &
            "<Attribute selected='true'><Element Name='Supply Temp'/><BacOid Class='2' Id='1331'/><object ref='AHU.AV1331'><property id='85'><data><float>0</float></data></property></object></Attribute>" &
            "<Attribute selected='false'><Element Name='Not taken'/><BacOid Class='5' Id='7'/><object ref='AHU.BV7'><property id='85'><data><float>0</float></data></property></object></Attribute>" &
            "</Attributes></Template>")
        Post(f, Sub() vd.TsbView_ImpCCTAttrTemplate.PerformClick())
        AnswerFile(f, vd.OpenFileDialog, file)
        Assert.Contains("successfully", AnswerMessage(f, DialogResult.OK))
    End Sub

    <Fact>
    Public Sub ImportsACCTAttributeTemplateAsAView()
        Dim vd = Open()
        ImportCCTTemplate(vd)
        Dim columns = f.Ui(Function()
                               Dim view = vd.RefData_DS.tView.Select("Name LIKE 'Imported CCT Attr. Template*'").Last()
                               Return vd.RefData_DS.tViewColumn.Select("View_ID = " & view("ID").ToString)
                           End Function)
        ' Assert.Single shows that the attribute with selected='false' was skipped.
        Dim column = Assert.Single(columns)
        Assert.Equal("Supply Temp", column("ObjectName"))
        Assert.Equal(1331, CInt(column("ObjectInstance")))
        ' Class='2' and Id='1331' in the template give the attribute name "AV:1331", and the float
        ' data gives the FLOAT type.
        Assert.Equal("AV:1331", column("AttributeName"))
        Assert.Equal(85, CInt(column("PropertyID")))
        Assert.Equal("FLOAT", column("DataType"))
        CancelAndWait(vd)
    End Sub

    <Fact>
    Public Sub ExportsTheColumnsOfAViewAsAMapTemplate()
        Dim file As String = TempFile(".json")
        Dim vd = Open()
        ImportCCTTemplate(vd)
        ' The "*" pattern picks the newest imported template view, since the shared data may
        ' already hold others from earlier tests.
        PickView(vd, "Imported CCT Attr. Template*")
        ' The MAP export is a column action, so the column tab is selected first.
        f.Ui(Sub() vd.tabMain.SelectedTab = vd.tbpColumnDef)
        Post(f, Sub() vd.tsmViewCol_ExportAttrTemplateMAP.PerformClick())
        AnswerFile(f, vd.SaveFileDialog, file)
        Assert.Contains("successfully", AnswerMessage(f, DialogResult.OK))
        Dim json As String = IO.File.ReadAllText(file)
        Assert.Contains("""Creator"": ""MAP""", json)
        ' In the JSON the object ID and class are numbers, while the attribute (property 85) is
        ' written as a string.
        Assert.Contains("""ID"": 1331,", json)
        Assert.Contains("""ClassId"": 2,", json)
        Assert.Contains("""Attribute"": ""85""", json)
        Assert.Contains("""Name"": ""Supply Temp""", json)
        CancelAndWait(vd)
    End Sub

    <Fact>
    Public Sub BrowsesACAFForTheAttributeOfAColumn()
        Dim caf As String = TempFile(".caf")
        ' The CAF is a zip with a caf.xml entry; the Using blocks close the entry and the archive,
        ' which completes the zip before the browser reads it.
        Using zip As New IO.Compression.ZipArchive(IO.File.Create(caf), IO.Compression.ZipArchiveMode.Create)
            Using writer As New StreamWriter(zip.CreateEntry("caf.xml").Open())
                writer.Write("<objects xmlns='urn:caf'><object classid='2' objectid='1331' ref='AHU.2_1331'>" &
                             "<property id='2390'><data><string>Supply Temp</string></data></property></object>" &
                             "<object classid='575' objectid='1' ref='8-1/575_1'/></objects>")
            End Using
        End Using
        Dim vd = Open()
        AddView(vd, "Browsed view")
        f.Ui(Sub()
                 vd.tabMain.SelectedTab = vd.tbpColumnDef
                 vd.tsbViewCol_Add.PerformClick()
             End Sub)
        ' Both the browser and its file dialog are modal, so each click that opens one is posted.
        Post(f, Sub() vd.btnAttributeName_Browse.PerformClick())
        Dim selector = WaitForm(Of FrmCAFObjSelector)(f)
        Post(f, Sub() selector.btnOpen.PerformClick())
        AnswerFile(f, selector.OpenFileDialog, caf)
        ' Only one grid row is expected, although the file holds two objects.
        Assert.True(f.WaitFor(Function() selector.dgvObjects.Rows.Count = 1, 10), "The AV object is not listed")
        f.Ui(Sub()
                 ' The current cell marks the object that OK takes.
                 selector.dgvObjects.CurrentCell = selector.dgvObjects.Rows(0).Cells(0)
                 selector.btnOK.PerformClick()
             End Sub)
        Assert.True(f.WaitFor(Function() Not selector.Visible, 10))
        Assert.Equal({"AV:1331", "3113", "FLOAT"}, f.Ui(Function() {vd.txtViewCol_AttributeName.Text, vd.txtViewCol_PropertyID.Text, vd.txtViewCol_DataType.Text}))

        f.Ui(Sub() vd.tsbViewCol_Save.PerformClick())
        ' Single fails unless exactly one saved column has that attribute name.
        Dim column = f.Ui(Function() vd.RefData_DS.tViewColumn.Select("AttributeName = 'AV:1331'").Single())
        Assert.Equal("Supply Temp", column("ObjectName"))
        ' The object reference is the ref attribute of the chosen object in the CAF.
        Assert.Equal("AHU.2_1331", column("ObjectReference"))
        Assert.Equal(3113, CInt(column("PropertyID")))
        CancelAndWait(vd)
    End Sub

    ''' <summary>The CAF the attribute browser reads: a valid file loads and its result says OK.</summary>
    <Fact>
    Public Sub LoadsAValidCAFWithTheResultOK()
        Dim caf As String = TempFile(".caf")
        Try
            ' The Finally block deletes the file even when loading fails.
            Using zip As New IO.Compression.ZipArchive(IO.File.Create(caf), IO.Compression.ZipArchiveMode.Create)
                Using writer As New StreamWriter(zip.CreateEntry("caf.xml").Open())
                    writer.Write("<objects xmlns='urn:caf'><object classid='2' objectid='1331' ref='AHU.2_1331'/></objects>")
                End Using
            End Using
            Dim explorer As New CAF_Explorer
            ' A zip with a caf.xml entry holding one bare object is enough for the load to report
            ' OK.
            Assert.True(explorer.LoadCAFIntoXMLDoc(caf))
            Assert.Equal(CAF_Explorer.LoadCAFResults.OK, explorer.Load_Result)
        Finally
            IO.File.Delete(caf)
        End Try
    End Sub
End Class
