' Drives the device list grid and its toolbar. Edit loads pobjControllerInfo from the selected
' row, hands it to a FrmDeviceInfo dialog and, on OK, merges the dialog's copy back into
' Utils_DS.DeviceList. Grid events commit pending edits, revalidate cells that show an error, make
' user deletions final, and send the delete menu to either row deletion or cell clearing. A
' double-click on a column whose Tag starts with "STRUCT" can open a picker for a peer reference.
' Refresh filters the rows by FrmMain.m_CurrentStep.
Imports System.ComponentModel
Imports System.Windows.Forms.ComboBox

Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates

Imports SolreTra.Tools.Garvevex.Applications.Controllers
Imports SolreTra.Tools.Garvevex.DataTypes
Imports SolreTra.Tools.Garvevex.DeviceLoading
Imports SolreTra.Tools.Garvevex.DeviceMessaging
Imports SolreTra.Tools.Garvevex.DeviceMessaging.Soap
Imports SolreTra.Tools.Garvevex.DeviceMessaging.Soap.Http
Imports SolreTra.Tools.Garvevex.Objects

Partial Public Class FrmDeviceList
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Delegate signatures for the form's events; only Button_Next_Enabled carries a value, and it
    ''' is passed as a String.
    ''' </summary>
    Public Delegate Sub Button_Next_EnabledEventHandler(ByVal value As String)
    Public Delegate Sub ControllerInfo_ShowEventHandler()
    Public Delegate Sub Discovery_CancelledEventHandler()
    Public Delegate Sub Discovery_RequestedEventHandler()
    Public Delegate Sub Validation_RequestedEventHandler()


#Region "Main Grid Menu Handling"


#End Region

#Region "Buttons"


    Private Sub TsbEdit_Click(sender As Object, e As EventArgs) Handles tsbEdit.Click
        Try
            Dim CurrentDR As DataGridViewRow = Nothing
            Dim CurrentNewDR As Utils_DS.DeviceListRow

            ' A whole-row selection takes priority; otherwise the row of the first selected cell
            ' is used, and with nothing selected the handler does nothing.
            If dgvMain.SelectedRows.Count > 0 Then
                CurrentDR = dgvMain.SelectedRows(0)
            ElseIf dgvMain.SelectedCells.Count > 0 Then
                CurrentDR = dgvMain.Rows(dgvMain.SelectedCells(0).RowIndex)
            Else
                Exit Try
            End If

            ' The CType assumes the grid is bound through a DataView; a row without such a binding
            ' throws, and ErrHnd reports it.
            Dim datarow As DataRow = CType(CurrentDR.DataBoundItem, DataRowView).Row

            If (datarow IsNot Nothing) Then
                ' This implicit narrowing relies on the bound rows being Utils_DS.DeviceList rows.
                CurrentNewDR = datarow
            Else
                Exit Try
            End If

            'Set the selected device in pobjControllerInfo
            pobjControllerInfo.UpdateFromDatarow(CurrentNewDR)
            ' The controller object keeps the values; the row reference is only cleared here.
            CurrentNewDR = Nothing


            Dim Frm As FrmDeviceInfo = New FrmDeviceInfo(Me.Utils_DS.DeviceList)
            If Frm Is Nothing Then
                Exit Try
            End If

            Frm.ControllerInfo = pobjControllerInfo
            Frm.ComunicationBusType = p_ComunicationBusType
            Frm.ToolMode = p_ToolMode

            Frm.ShowDialog()

            If (Frm.DialogResult = DialogResult.OK) Then


                Dim DeviceDR As Utils_DS.DeviceListRow = Nothing
                Dim DeviceDT As Utils_DS.DeviceListDataTable = New Utils_DS.DeviceListDataTable
                ' A separate one-row table is filled instead of editing the bound row in place;
                ' Merge updates the DeviceList row with the same primary key, or appends the row
                ' if the table defines no key.
                DeviceDR = DeviceDT.NewDeviceListRow()
                pobjControllerInfo = Frm.ControllerInfo
                pobjControllerInfo.UpdateToDatarow(DeviceDR)
                DeviceDT.AddDeviceListRow(DeviceDR)
                Me.Utils_DS.DeviceList.Merge(DeviceDT)
                ' Marks the merged values as unchanged so they don't stay pending as
                ' modifications.
                Me.Utils_DS.DeviceList.AcceptChanges()
            End If
            ' A form shown with ShowDialog is hidden, not disposed, when it closes, so it is
            ' disposed explicitly.
            Frm.Dispose()
            Frm = Nothing

        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub

    Private Sub TsbShowLog_Click(sender As Object, e As EventArgs) Handles TsbShowLog.Click
        Call ShowLogFile()
    End Sub
#End Region

#Region "Main Grid"

    Private Sub DgvMain_LostFocus(sender As Object, e As EventArgs) Handles dgvMain.LostFocus
        Try
            ' Pushes a typed but unconfirmed cell value into the bound data when the grid loses
            ' focus.
            dgvMain.CommitEdit(DataGridViewDataErrorContexts.Commit)
        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub

    Private Sub DgvMain_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles dgvMain.CellEndEdit

        Try
            Dim tmp As Integer = e.ColumnIndex
            ' Column 0 and negative indexes are skipped, and full validation runs only when the
            ' edited cell already shows an error text; the first argument is True only at step 2.
            If tmp <= 0 Then Exit Try
            If Not String.IsNullOrEmpty(dgvMain.Rows(e.RowIndex).Cells(tmp).ErrorText) Then
                IsValidDeviceListData((Me.CurrentStep = 2), True)

            End If

        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub

    Private Sub DgvMain_UserDeletedRow(sender As Object, e As DataGridViewRowEventArgs) Handles dgvMain.UserDeletedRow
        Try
            ' After the user deletes a row, AcceptChanges removes it from the table for good
            ' instead of keeping it in the Deleted state.
            Me.Utils_DS.DeviceList.AcceptChanges()

        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub

    Private Sub MnuDelete_Click(sender As Object, e As EventArgs) Handles mnuDelete.Click
        ' The menu item follows the toolbar delete button's enabled state.
        If Not (Me.tsbDelete.Enabled) Then Exit Sub
        If (Me.dgvMain.SelectedRows.Count > 0) Then
            DeleteSelectedDataGridRow()
        ElseIf (Me.dgvMain.SelectedCells.Count > 0) Then
            ClearSelectedDataGridCell()
        End If

    End Sub

    Private Sub DgvMain_CellMouseDoubleClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgvMain.CellMouseDoubleClick
        Try

            ' A row-header double-click reports column -1.
            If e.ColumnIndex < 0 Then
                Exit Try
            End If

            Select Case dgvMain.Columns(e.ColumnIndex).Name

                ' A double-click on the browse column has no action in this handler.
                Case dgvMain_BrowseCAFFilename.Name

                Case Else


                    If dgvMain.ReadOnly Then
                        Exit Try
                    End If

                    If dgvMain.Columns(e.ColumnIndex).Tag Is Nothing Then
                        Exit Try
                    End If

                    If IsNumeric(dgvMain.Columns(e.ColumnIndex).Tag) Then
                        Exit Try
                    End If

                    ' For example, the Tag "STRUCT:5" splits into {"STRUCT","5"}, upper bound 1,
                    ' so it passes both checks and "5" is parsed by GetInt; numeric Tags and Tags
                    ' without a colon are ignored.
                    Dim Str As String = GetStr(dgvMain.Columns(e.ColumnIndex).Tag, "", "")
                    Dim Strs() As String = Split(Str, ":")
                    If Strs.GetUpperBound(0) <= 0 Then
                        Exit Try
                    End If

                    If Strs(0) <> "STRUCT" Then
                        Exit Try
                    End If

                    Dim structType As Integer = GetInt(Strs(1), 0, 0)
#Disable Warning BC42016
                    ' Only PeerReference has handling; any other struct type falls through.
                    Select Case CType(structType, APSStructEnums)

                        Case APSStructEnums.PeerReference
                            SelectPeerReference(e.ColumnIndex, e.RowIndex)
                            ' Ends edit mode so the chosen reference is committed to the cell.
                            dgvMain.EndEdit()

                        Case Else

                    End Select
#Enable Warning BC42016

            End Select


        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub
    Private Sub DgvMain_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles dgvMain.CellFormatting

    End Sub

    Private Sub TsbNeverMulticast_CheckedChanged(sender As Object, e As EventArgs) Handles tsbNeverMulticast.CheckedChanged
        Try
            ' The toolbar image follows the checked state; any error here is ignored.
            Me.tsbNeverMulticast.Image = If(Me.tsbNeverMulticast.Checked = True, My.Resources.CheckBox_16x, My.Resources.CheckboxUncheck_16x)

        Catch
        End Try
    End Sub

    Private Sub TsbRefreshGrid_Click(sender As Object, e As EventArgs) Handles TsbRefreshGrid.Click


        ' Before step 2 every device is shown; from step 2 on, only rows whose Selected column is
        ' True are shown.
        If FrmMain.m_CurrentStep < 2 Then
            Call SetBindingSourceFilter(String.Empty)
            Exit Sub
        End If
        Call SetBindingSourceFilter("Selected = True")

    End Sub

    Private Sub FrmDeviceList_ResizeEnd(sender As Object, e As EventArgs) Handles MyBase.ResizeEnd
        Dim tmp As DataGridView = Me.dgvMain
        ' Repaints the grid once after the resize finishes.
        tmp.Refresh()
    End Sub


#End Region
End Class
