Imports SolreTra.APLT
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Read and write attributes, and online commands, on controllers of the stand-in. The plan of
''' each row stops at its licence check (the licence server refuses here): the tests begin behind
''' it, with the row in the state a licensed plan leaves it (ProcessStatus 3, in queue).
''' </summary>
<Collection("app")>
Public Class AttributeTests
    Private ReadOnly f As AppFixture

    Public Sub New(fixture As AppFixture)
        f = fixture
    End Sub

    ''' <summary>Connects by Bluetooth in the given mode, discovers, and queues the device of the MAC.</summary>
    Private Function ConnectAndQueue(toolMode As RadioButton, mac As Integer) As Utils_DS.DeviceListRow
        f.Ui(Sub()
                 toolMode.Checked = True
                 f.Main.rabBluetooth.Checked = True
                 f.Main.btnNext.PerformClick()
             End Sub)
        Assert.True(f.WaitFor(Function() ModMain.p_ConnectionStatus = 1 AndAlso f.Main.lblTitle.Text.EndsWith("Connected"), 60), f.Ui(Function() ModMain.p_ConnectionStatus & "|" & f.Main.ssStatusLabel.Text & "|" & String.Join(",", Application.OpenForms.Cast(Of Form).Select(Function(x) x.Text & ":" & x.Visible))))
        f.Ui(Sub() f.DeviceList.btnDiscovery.PerformClick())
        Assert.True(f.WaitFor(Function() f.DeviceList.btnDiscovery.Enabled AndAlso f.DeviceList.Utils_DS.DeviceList.Rows.Count >= 2, 180))
        Return f.Ui(Function()
                        Dim row As Utils_DS.DeviceListRow = f.DeviceList.Utils_DS.DeviceList.Select("MACAddress = " & mac)(0)
                        row.Selected = True
                        row.ProcessStatus = CInt(ProcessStatus.InQueue)
                        Return row
                    End Function)
    End Function

    ''' <summary>A view (combo index 1 or 2) whose one column is a string property of the device object.</summary>
    Private Sub ChooseView(index As Integer, propertyId As Integer)
        f.Ui(Sub()
                 If pRefData_DS.tView.FindByID(index + 1) Is Nothing Then
                     pRefData_DS.tView.AddtViewRow(index + 1, "View " & propertyId, True, index + 1)
                     pRefData_DS.tViewColumn.AddtViewColumnRow(index, index + 1, "P" & propertyId, "", "", propertyId, 0, "STRING", "", "", 30, "", 1, 8, 4194303, 0, "", "", "", 0)
                 End If
                 f.DeviceList.LoadViewCombo(True)
                 f.DeviceList.TscViewCombo.SelectedIndex = index
             End Sub)
    End Sub

    ''' <summary>A click of a button that the licensed plan would have enabled.</summary>
    Private Sub Click(button As Button)
        f.Ui(Sub() GetType(Button).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(button, New Object() {EventArgs.Empty}))
    End Sub

    ''' <summary>Reading goes on to its end also when the row's instance number was edited (only a write sends it).</summary>
    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub ReadsAnAttributeIntoTheViewColumn(instanceNumberEdited As Boolean)
        Dim row = ConnectAndQueue(f.Main.RabMode_ReadWriteAttr, 7)
        Try
            ChooseView(1, 77)
            If instanceNumberEdited Then f.Ui(Sub() row.InstanceNumber = row.Orig_InstNumber + 1UI)
            Click(f.Main.btnReadAttribute)
            Assert.True(f.WaitFor(Function() f.Main.ssStatusLabel.Text = "Reading Process Completed", 60), f.Ui(Function() f.Main.ssStatusLabel.Text))
            Assert.Equal("VAV-7", f.Ui(Function() row("_v2_c1").ToString))
        Finally
            f.BackToStart()
        End Try
    End Sub

    <Fact>
    Public Sub WritesAnAttributeThatReadsBack()
        Dim row = ConnectAndQueue(f.Main.RabMode_ReadWriteAttr, 4)
        Try
            ChooseView(2, 28)
            f.Ui(Sub() row("_v3_c2") = "Box 4")
            Click(f.Main.btnWriteAttribute)
            Assert.True(f.WaitFor(Function() f.Main.ssStatusLabel.Text = "Writing Process Completed", 60), f.Ui(Function() f.Main.ssStatusLabel.Text & "|" & row.Status))
            f.Ui(Sub() row("_v3_c2") = "")
            Click(f.Main.btnReadAttribute)
            Assert.True(f.WaitFor(Function() f.Main.ssStatusLabel.Text = "Reading Process Completed", 60))
            Assert.Equal("Box 4", f.Ui(Function() row("_v3_c2").ToString))
        Finally
            f.BackToStart()
        End Try
    End Sub

    <Fact>
    Public Sub AppliesAnOnlineCommand()
        Dim row = ConnectAndQueue(f.Main.RabMode_OnlineCommand, 7)
        Try
            f.Ui(Sub() row.CmdAction = 1)
            Click(f.Main.BtnOnlineCommand)
            Assert.True(f.WaitFor(Function() f.Main.ssStatusLabel.Text = "Applying Commands Completed", 60), f.Ui(Function() f.Main.ssStatusLabel.Text & "|" & row.Status))
            Assert.Equal("5|Done", f.Ui(Function() row.ProcessStatus & "|" & row.Status))
        Finally
            f.BackToStart()
        End Try
    End Sub
End Class
