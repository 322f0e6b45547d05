Imports System.Xml

''' <summary>
''' Picks one AV, BV or MV object of a CAF file. The pick comes back as SelectedObject, its
''' attribute name as "AV:1331".
''' </summary>
Public Class FrmCAFObjSelector
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Docked at the top, above the grid; the OK and Cancel buttons sit in the panel docked at the
    ''' bottom.
    ''' </summary>
    Friend WithEvents btnOpen As New Button With {.Text = "Open CAF...", .Dock = DockStyle.Top}
    Friend ReadOnly OpenFileDialog As New OpenFileDialog With {.Filter = "CAF files (*.caf)|*.caf|All files (*.*)|*.*"}
    Friend ReadOnly dgvObjects As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
    Private ReadOnly pnlButtons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 36}
    Friend ReadOnly btnOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
    Private ReadOnly btnCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
    ''' <summary>
    ''' Backs the grid. LoadObjects adds row values in the same order as these columns, and
    ''' FormClosing reads them back by column name, so both depend on the names and order set in the
    ''' constructor.
    ''' </summary>
    Private ReadOnly mdtObjects As New DataTable

    ''' <summary>The CAF file whose objects are listed.</summary>
    Friend Property CAFFilename As String
    ''' <summary>The object chosen with OK (Nothing otherwise).</summary>
    Friend Property SelectedObject As ViewColumn

    Public Sub New()
        MyBase.New()
        Me.Text = "CAF Object Selector"
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(640, 420)
        ' Both buttons carry a DialogResult, so in a modal show either click closes the form with
        ' that result, and FormClosing then reads it.
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
        mdtObjects.Columns.Add("AttributeName", GetType(String))
        mdtObjects.Columns.Add("ObjectName", GetType(String))
        mdtObjects.Columns.Add("ObjectDescription", GetType(String))
        mdtObjects.Columns.Add("ObjectReference", GetType(String))
        mdtObjects.Columns.Add("ObjectType_ID", GetType(Integer))
        mdtObjects.Columns.Add("ObjectInstance", GetType(Integer))
        dgvObjects.DataSource = mdtObjects
        ' With right-to-left flow the first control added sits at the right edge, so Cancel ends
        ' up rightmost with OK to its left.
        pnlButtons.Controls.Add(btnCancel)
        pnlButtons.Controls.Add(btnOK)
        ' WinForms docks controls in reverse order of addition, so the grid, added first, fills
        ' only the space the top button and bottom panel leave.
        Me.Controls.Add(dgvObjects)
        Me.Controls.Add(btnOpen)
        Me.Controls.Add(pnlButtons)
    End Sub

    Private Sub FrmCAFObjSelector_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Cleared on every load, so it stays Nothing unless this showing ends with OK. A
        ' CAFFilename set before the form is shown is listed at once.
        SelectedObject = Nothing
        If Not String.IsNullOrEmpty(CAFFilename) Then LoadObjects(CAFFilename)
    End Sub

    Private Sub BtnOpen_Click(sender As Object, e As EventArgs) Handles btnOpen.Click
        OpenFileDialog.InitialDirectory = pInitSettings.ImportFolderPath
        If OpenFileDialog.ShowDialog(Me) = DialogResult.OK Then
            CAFFilename = OpenFileDialog.FileName
            LoadObjects(CAFFilename)
        End If
    End Sub

    ''' <summary>
    ''' Lists the AV, BV and MV objects of the file with their name and description properties.
    ''' </summary>
    Friend Sub LoadObjects(ByVal filename As String)
        Try
            ' Cleared first, so a reload never appends to the old list, and a file that cannot be
            ' read leaves the grid empty.
            mdtObjects.Clear()
            Dim cafExplorer As New CAF_Explorer
            If Not cafExplorer.LoadCAFIntoXMLDoc(filename) Then
                MsgBox("The CAF file cannot be read: " & cafExplorer.Load_ResultDetails, MsgBoxStyle.Exclamation, Me.Text)
                Exit Sub
            End If
            ' local-name() matches object elements at any depth whatever their namespace prefix.
            For Each obj As XmlElement In cafExplorer.XML_Doc.SelectNodes("//*[local-name()='object']")
                Dim typeName As String = ""
                Select Case GetInt(obj.GetAttribute("classid"), -1, -1)
                    Case mCAF_XML.CAFObj_ClassIDs.AV : typeName = "AV"
                    Case mCAF_XML.CAFObj_ClassIDs.BV : typeName = "BV"
                    Case mCAF_XML.CAFObj_ClassIDs.MV : typeName = "MV"
                End Select
                ' A classid that is none of AV, BV or MV leaves typeName empty, and that object is
                ' skipped.
                If typeName.Length = 0 Then Continue For
                ' For example, an AV object with objectid 1331 gets the attribute name "AV:1331",
                ' and 1331 is also stored as its instance.
                Dim instance As Integer = GetInt(obj.GetAttribute("objectid"), 0, 0)
                mdtObjects.Rows.Add(typeName & ":" & instance.ToString, GetPropertyText(obj, mCAF_XML.CAFObj_PropertyIDs.Name),
                                    GetPropertyText(obj, mCAF_XML.CAFObj_PropertyIDs.Description), obj.GetAttribute("ref"),
                                    GetObjectType_ID(typeName), instance)
            Next
        Catch ex As Exception
            ' An exception stops the loop, but rows already added stay in the grid.
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    Private Shared Function GetPropertyText(ByVal obj As XmlElement, ByVal propertyId As Integer) As String
        ' Picks the first direct child property whose id attribute equals propertyId as text, e.g.
        ' 5 gives "[@id='5']". A missing property yields an empty string.
        Dim prop As XmlNode = obj.SelectSingleNode("*[local-name()='property'][@id='" & propertyId.ToString & "']")
        Return If(prop Is Nothing, String.Empty, prop.InnerText)
    End Function

    Private Sub FrmCAFObjSelector_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Only an OK close with a current row builds the result; OK with an empty grid leaves
        ' SelectedObject as Nothing.
        If Me.DialogResult = DialogResult.OK AndAlso dgvObjects.CurrentRow IsNot Nothing Then
            Dim row As DataRowView = TryCast(dgvObjects.CurrentRow.DataBoundItem, DataRowView)
            If row IsNot Nothing Then
                ' The values come from the row as loaded, so ObjectType_ID is the one
                ' GetObjectType_ID gave for AV, BV or MV.
                SelectedObject = New ViewColumn With {
                    .ObjectReference = row("ObjectReference").ToString,
                    .ObjectName = row("ObjectName").ToString,
                    .ObjectDescription = row("ObjectDescription").ToString,
                    .ObjectType_ID = CInt(row("ObjectType_ID")),
                    .ObjectInstance = CInt(row("ObjectInstance"))}
                AttributeName = row("AttributeName").ToString
            End If
        End If
    End Sub

    ''' <summary>The attribute name of the pick, e.g. "AV:1331".</summary>
    Friend Property AttributeName As String
End Class
