' Manages the device-list grid of the form and the typed table Utils_DS.DeviceList bound behind
' it. It deletes selected rows or clears selected cells after a confirmation, enables buttons from
' the current selection, and fills cells from a file dialog or a peer-reference dialog. It also
' reacts to clicks on the checkbox columns. Click handlers load the shared pobjControllerInfo
' object and set m_deviceListRow and m_ShowDeviceInfo before bgwGetControllerInfo starts, and its
' completion handler reads all three. Discovery, validation and Next-button state are handed off
' through raised events, and each handler sends exceptions to ErrHnd instead of letting them
' escape.
Option Explicit On

Imports System.ComponentModel
Imports System.IO

Partial Public Class FrmDeviceList

#Region " Methods"

#Region " Friends Methods"
    ''' <summary>
    ''' Deletes the table rows behind the grid's selected rows after the user confirms, then commits
    ''' the deletions and refreshes the grid and button state. Nothing happens when no whole row is
    ''' selected, because the count check comes before the dialog.
    ''' </summary>
    Friend Sub DeleteSelectedDataGridRow()
        Try
            Dim dialgTitle As String = ModL10n.Translate4Display(TRANSLATE_CONTEXT, "MsgDialogTitle", "Delete")
            Dim dialgPrompt As String = ModL10n.Translate4Display(TRANSLATE_CONTEXT, "MsgDialogPrompt", "Do you want to delete the selected row(s)? Please, confirm.")
            Dim dialgInfo As String = ModL10n.Translate4Display(TRANSLATE_CONTEXT, "MsgDialogPrompt", "(Be aware, if you press the button [Yes] the row(s) will be removed. This operation cannot be undone)")
            If dgvMain.SelectedRows.Count > 0 Then
                If (ShowDeleteMsgBox(dialgTitle, dialgPrompt, dialgInfo) = DialogResult.Yes) Then
                    Dim CntrNum As UInt32 = 0
                    Dim InstNum As UInt64 = 0
                    Dim MACAdd As Byte = 0
                    ' Every selected cell also selects its whole row, so cells picked in rows that
                    ' were not fully selected are deleted along with the selected rows.
                    If dgvMain.SelectedCells.Count > 0 Then
                        For Each dgvC As DataGridViewCell In dgvMain.SelectedCells
                            dgvMain.Rows(dgvC.RowIndex).Selected = True
                        Next dgvC
                    End If
                    If dgvMain.SelectedRows.Count > 0 Then
                        For Each dgvR As DataGridViewRow In dgvMain.SelectedRows
                            ' Each row is located in the table by the triple controller number,
                            ' instance number and MAC address. The grid cells are read as text and
                            ' converted, and the matching DataRow is then marked deleted.
                            CntrNum = GetUInt(dgvR.Cells(dgvMain_ControllerNumber.Index).Value.ToString, 0UI, 0UI)
                            InstNum = GetULng(dgvR.Cells(dgvMain_InstanceNumber.Index).Value.ToString, 0UL, 0UL)
                            MACAdd = GetByte(dgvR.Cells(dgvMain_MACAddress.Index).Value.ToString, CByte(0), CByte(0))
                            Call FindByControllerNumber(Utils_DS.DeviceList, CntrNum, InstNum, MACAdd).Delete()
                        Next dgvR
                    End If
                    ' Delete only marks rows as Deleted. AcceptChanges removes them from the table
                    ' for good, so they cannot be restored later with RejectChanges.
                    Utils_DS.DeviceList.AcceptChanges()
                    dgvMain.Refresh()
                    ' The deleted rows leave the selection, so the Delete, Edit and Get-info
                    ' buttons are re-evaluated.
                    Call EnableDeleteGetDeviceInfoButton()
                End If
            End If
        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub
    ''' <summary>
    ''' Clears the values of the selected cells after confirmation. A cell is touched only if it is
    ''' editable, or if it is read-only but its column's Tag text starts with "STRUCT".
    ''' </summary>
    Friend Sub ClearSelectedDataGridCell()
        Try
            Dim dialgTitle As String = ModL10n.Translate4Display(TRANSLATE_CONTEXT, "MsgDialogTitle", "Clear")
            Dim dialgPrompt As String = ModL10n.Translate4Display(TRANSLATE_CONTEXT, "MsgDialogPrompt", "Do you want to clear the selected cell(s)? Please, confirm.")
            Dim dialgInfo As String = ModL10n.Translate4Display(TRANSLATE_CONTEXT, "MsgDialogPrompt", "(Be aware, if you press the button [Yes] the cell(s) will be cleared. This operation cannot be undone)")
            If dgvMain.SelectedCells.Count > 0 Then
                If (ShowDeleteMsgBox(dialgTitle, dialgPrompt, dialgInfo) = DialogResult.Yes) Then
                    For Each dgvC As DataGridViewCell In dgvMain.SelectedCells
                        If (Not dgvC.ReadOnly) OrElse (dgvMain.Columns(dgvC.ColumnIndex).Tag IsNot Nothing AndAlso dgvMain.Columns(dgvC.ColumnIndex).Tag.ToString.StartsWith("STRUCT")) Then ' This condition uses the short-circuit logical operator AndAlso, so the second condition is evaluated only if the first evaluates to [True]. Why would we do that? Because if the [Tag] is equal to [Nothing]/[Null], the expression of the second condition: [dgvMain.Columns(dgvC.ColumnIndex).Tag.ToString.StartsWith("STRUCT")], would throw an exception.
                            ' Matching on GetType compares exact types, so a subclass of one of
                            ' these cell types falls through every Case and keeps its value.
                            Select Case dgvC.GetType
                                Case GetType(DataGridViewCheckBoxCell) ' Operation 'Uncheck'.
                                    ' A checkbox cell is unchecked by writing 0.
                                    dgvC.Value = 0
                                Case GetType(DataGridViewTextBoxCell) ' Operation 'Delete'.
                                    ' Text cells are reset by their value type: strings become
                                    ' empty, and all signed, unsigned and floating types become 0.
                                    ' Any other value type, such as Date or Boolean, is left as it
                                    ' was.
                                    Select Case dgvC.ValueType
                                        Case GetType(String)
                                            dgvC.Value = String.Empty
                                        Case GetType(Short), GetType(Integer), GetType(Long)
                                            dgvC.Value = 0
                                        Case GetType(UInt16), GetType(UInt32), GetType(UInt64)
                                            dgvC.Value = 0
                                        Case GetType(Single), GetType(Double)
                                            dgvC.Value = 0
                                        Case Else
                                    End Select
                                ' Button cells have no value to clear and are skipped.
                                Case GetType(DataGridViewButtonCell) ' Operation 'Erase'.
                                Case GetType(DataGridViewComboBoxCell) ' Operation 'Delete'.
                                    ' A combo-box cell is reset by writing -1 rather than Nothing.
                                    dgvC.Value = -1
                            End Select
                        End If
                    Next dgvC
                    ' The cleared values are committed in the bound table, so later RejectChanges
                    ' calls cannot bring them back.
                    Utils_DS.DeviceList.AcceptChanges()
                End If
            End If
        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub
    ''' <summary>
    ''' Resets the row-header column to a width of 25 and removes any error text from the top-left
    ''' header cell.
    ''' </summary>
    Friend Sub ClearDGVErrors()
        Try
            dgvMain.RowHeadersWidth = 25
            dgvMain.TopLeftHeaderCell.ErrorText = ""
        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub
    ''' <summary>
    ''' One flag drives the Delete, Edit and Get-device-info buttons together. It is True only when
    ''' forceDisable is False, the grid has rows, and at least one row or cell is selected. For
    ''' example, with 3 rows and a single cell selected, all three buttons are enabled; with
    ''' forceDisable True, all are disabled whatever the selection.
    ''' </summary>
    Public Sub EnableDeleteGetDeviceInfoButton(Optional forceDisable As Boolean = False)
        Try
            Dim DeleteTransferButtonEnabled As Boolean = False
            If forceDisable = False AndAlso dgvMain.Rows.Count > 0 Then
                DeleteTransferButtonEnabled = dgvMain.SelectedRows.Count > 0
                If Not DeleteTransferButtonEnabled Then DeleteTransferButtonEnabled = dgvMain.SelectedCells.Count > 0
            End If
            tsbDelete.Enabled = DeleteTransferButtonEnabled
            tsbEdit.Enabled = DeleteTransferButtonEnabled ' I call it transfer but it is the edit of the property.
            btnGetDeviceInfo.Enabled = DeleteTransferButtonEnabled
        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub
#End Region

#Region " Private Methods"
    ''' <summary>
    ''' Lets the user pick a .caf file for the row and stores the full path in the column just left
    ''' of the clicked browse column. The code depends on that column order.
    ''' </summary>
    Private Sub SelectCAFFilename(ByVal columnIndex As Integer, ByVal rowIndex As Integer)
        Try
            Dim strFolder As String = dgvMain.Rows(rowIndex).Cells(columnIndex - 1).Value.ToString ' dgvMain_CAFFilename Column index (columnIndex) - 1 = dgvMain_CAFFolder Column index.
            ' The file name is emptied first so a path from an earlier call is not offered again.
            OpenFileDialog.FileName = ""
            OpenFileDialog.Title = "Please select a .CAF file."
            OpenFileDialog.Multiselect = False
            OpenFileDialog.Filter = "CCT (.caf)|*.caf"
            OpenFileDialog.FilterIndex = 1
            ' The stored path is preselected only when it is an existing file.
            If strFolder.Length > 0 Then If File.Exists(strFolder) Then OpenFileDialog.FileName = strFolder
            ' The dialog result is not checked. The cell is written whenever FileName is
            ' non-empty, so cancelling after a preselected path writes that same path back.
            OpenFileDialog.ShowDialog()
            If OpenFileDialog.FileName.Length > 0 Then
                strFolder = OpenFileDialog.FileName
                With dgvMain.Rows(rowIndex).Cells(columnIndex - 1) ' dgvMain_CAFFilename Column index (columnIndex) - 1 = dgvMain_CAFFolder Column index.
                    .Value = strFolder
                    ' Validation is rerun only when the cell already shows an error, so a
                    ' corrected value can clear the stale error text.
                    If .ErrorText.Length > 0 Then Call IsValidDeviceListData(True, False)
                End With
            End If
        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub ' SelectCAFFilename method.
    ''' <summary>
    ''' Returns the typed DeviceList row for the first selected row, or, when no whole row is
    ''' selected, for the row of the first selected cell. It returns Nothing when nothing is
    ''' selected or when any step throws.
    ''' </summary>
    Private Function GetSelectedDataRow() As Utils_DS.DeviceListRow
        Dim dtRow As Utils_DS.DeviceListRow = Nothing
        Try
            Dim DgvRow As DataGridViewRow = Nothing
            If dgvMain.SelectedRows.Count > 0 Then
                DgvRow = dgvMain.SelectedRows(0)
            ElseIf dgvMain.SelectedCells.Count > 0 Then
                DgvRow = dgvMain.Rows(dgvMain.SelectedCells(0).RowIndex)
            End If
            If DgvRow IsNot Nothing Then
                ' The grid is data-bound, so each row's DataBoundItem is a DataRowView, and its
                ' Row is cast to the typed DeviceListRow.
                Dim dtRowV As DataRow = CType(DgvRow.DataBoundItem, DataRowView).Row
                If dtRowV IsNot Nothing Then
                    dtRow = CType(dtRowV, Utils_DS.DeviceListRow)
                    dtRowV = Nothing
                End If
                DgvRow.Dispose()
                DgvRow = Nothing
            End If
        Catch ex As Exception
            dtRow = Nothing
            Call ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return dtRow
    End Function 'GetSelectedDataRow function.
    ''' <summary>
    ''' Opens the peer-reference dialog prefilled with the cell's current text. Only an OK result
    ''' with a non-empty value is written back.
    ''' </summary>
    Private Sub SelectPeerReference(ByVal columnIndex As Integer, ByVal rowIndex As Integer)
        Try
            Dim FrmPeerReferce As New FrmPeerReference With {
                .PeerReferenceValue = dgvMain.Rows(rowIndex).Cells(columnIndex).Value.ToString
                }
            FrmPeerReferce.ShowDialog()
            If FrmPeerReferce.DialogResult = DialogResult.OK Then
                If Not String.IsNullOrEmpty(FrmPeerReferce.PeerReferenceValue) Then
                    With dgvMain.Rows(rowIndex).Cells(columnIndex)
                        .Value = FrmPeerReferce.PeerReferenceValue
                        ' The edited cell is marked with a Tag that starts with "STRUCT", the same
                        ' prefix that ClearSelectedDataGridCell tests on the column Tag.
                        .Tag = "STRUCT:748"
                        If .ErrorText.Length > 0 Then Call IsValidDeviceListData(True, False)
                    End With
                End If
            End If
        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub
#End Region

#End Region

#Region " Events handler"

#Region " Control events handler"
    ' BgwGetControllerInfo
    Private Sub BgwGetControllerInfo_DoWork(sender As Object, e As DoWorkEventArgs) Handles bgwGetControllerInfo.DoWork
        ' Runs on the worker thread. When multicast download is enabled in transfer-to-device
        ' mode, the async fetch is blocked on with GetResult, so RunWorkerCompleted fires only
        ' after it ends. Otherwise the synchronous fetch fills pobjControllerInfo. Exceptions
        ' thrown here are captured by BackgroundWorker in e.Error.
        If pInitSettings.EnableMulticastDownload AndAlso p_ToolMode = EnuToolMode.TransferToDevice Then
            GetControllerInfo_Async().GetAwaiter().GetResult()
        Else
            Call ModMain.GetControllerInfo(pobjControllerInfo)
        End If
    End Sub
    ''' <summary>
    ''' Runs when the worker ends and reads the shared pobjControllerInfo, m_deviceListRow and
    ''' m_ShowDeviceInfo. m_deviceListRow is whatever was last stored there, because
    ''' BtnGetDeviceInfo_Click does not set it.
    ''' </summary>
    Private Sub BgwGetControllerInfo_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles bgwGetControllerInfo.RunWorkerCompleted
        Try
            If pobjControllerInfo IsNot Nothing Then
                ' Only a row that belongs to some other table gets the model and firmware fields
                ' and is copied in. A row already in DeviceList is left alone here, so it is not
                ' imported twice.
                If m_deviceListRow IsNot Nothing AndAlso m_deviceListRow.Table IsNot Utils_DS.DeviceList Then
                    With pobjControllerInfo
                        m_deviceListRow.ModelName = .ModelName
                        m_deviceListRow.MainCodeVersion = .FirmwareVersion
                        m_deviceListRow.BootCodeVersion = .BootCodeVersion
                    End With
                    ' ImportRow adds a copy to DeviceList. Later changes to m_deviceListRow do not
                    ' reach the imported row.
                    Utils_DS.DeviceList.ImportRow(m_deviceListRow)
                    _idle = False ' This allows to show the info of the just discovered device.
                End If
                ' The device-info dialog opens only when the Get-info button started the worker.
                If m_ShowDeviceInfo Then
                    Dim frm As FrmDeviceInfo = New FrmDeviceInfo(Utils_DS.DeviceList)
                    If frm IsNot Nothing Then
                        frm.ComunicationBusType = p_ComunicationBusType
                        frm.ControllerInfo = pobjControllerInfo
                        frm.ShowDialog()

                        ' On OK, the edited controller info is written into a new one-row table,
                        ' which is merged into DeviceList. Merge matches rows on the primary key
                        ' when the table defines one, so a matching row is updated instead of
                        ' added again.
                        If (frm.DialogResult = DialogResult.OK) Then
                            Dim TmpDgvRow As Utils_DS.DeviceListRow = Nothing
                            Dim TmpDeviceList As New Utils_DS.DeviceListDataTable
                            TmpDgvRow = TmpDeviceList.NewDeviceListRow()
                            pobjControllerInfo = frm.ControllerInfo
                            pobjControllerInfo.UpdateToDatarow(TmpDgvRow)
                            TmpDeviceList.AddDeviceListRow(TmpDgvRow)
                            Utils_DS.DeviceList.Merge(TmpDeviceList)
                            Utils_DS.DeviceList.AcceptChanges()
                            RaiseEvent Validation_Requested()
                        End If
                        frm.Dispose()
                        frm = Nothing
                    End If
                End If
            Else
                ' A missing controller-info object is reported through ErrHnd instead of being
                ' used.
                Call ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, "Error: the object containing the Controller Info is 'empty'!", False)
            End If
        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ' BtnDiscovery
    Private Sub BtnDiscovery_Click(sender As Object, e As EventArgs) Handles btnDiscovery.Click
        ' Discovery is started only by raising Discovery_Requested. The buttons are switched first
        ' so the user can only stop it while it runs.
        Try
            btnDiscovery.Enabled = False
            btnStop.Enabled = True

            RaiseEvent Discovery_Requested()
        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ' BtnGetDeviceInfo
    Private Sub BtnGetDeviceInfo_Click(sender As Object, e As EventArgs) Handles btnGetDeviceInfo.Click
        ' Loads the selected row into pobjControllerInfo and starts the background fetch, with the
        ' dialog flag set. ControllerInfo_Show is raised right after the start, not when the
        ' worker completes.
        Try
            Dim dtRow As Utils_DS.DeviceListRow = GetSelectedDataRow()
            If dtRow IsNot Nothing Then
                pobjControllerInfo.UpdateFromDatarow(dtRow)
                dtRow = Nothing
                m_ShowDeviceInfo = True
                StartBackgroundWorker(bgwGetControllerInfo)

                RaiseEvent ControllerInfo_Show()
            End If
        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ' BtnStop
    Private Sub BtnStop_Click(sender As Object, e As EventArgs) Handles btnStop.Click
        ' Only disables Stop and raises Discovery_Cancelled; the discovery itself is stopped by
        ' the subscriber.
        Try
            btnStop.Enabled = False

            RaiseEvent Discovery_Cancelled()
        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ' DgvMain
    Private Sub DgvMain_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgvMain.CellMouseClick
        ' Only clicks in the browse column open the file dialog, and only while the grid is
        ' editable.
        Try
            If e.ColumnIndex >= 0 Then
                Select Case e.ColumnIndex
                    Case dgvMain_BrowseCAFFilename.Index    ' Is column dgvMain_BrowseCAFFilename?
                        If Not dgvMain.ReadOnly Then Call SelectCAFFilename(e.ColumnIndex, e.RowIndex)
                    Case Else
                End Select
            End If
        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub
    ''' <summary>
    ''' Handles clicks on cell content in the checkbox columns. Out-of-range indexes, such as header
    ''' clicks, are ignored, and so is any cell painted with the disabled color.
    ''' </summary>
    Private Sub DgvMain_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvMain.CellContentClick
        Try
            Dim columnIndex As Integer = e.ColumnIndex
            If columnIndex < 0 OrElse columnIndex >= dgvMain.Columns.Count Then Exit Sub
            Dim rowIndex As Integer = e.RowIndex
            If rowIndex < 0 OrElse rowIndex >= dgvMain.Rows.Count Then Exit Sub
            If dgvMain.Rows(rowIndex).Cells(columnIndex).Style.BackColor <> COLOR_DGV_CELL_DISABLED Then
                Select Case dgvMain.Columns(columnIndex).Name
                    Case dgvMain_Selected.Name             ' User press the column 'Selected'.
                        Try
                            ' In transfer-to-device mode any row can be ticked. In other modes a
                            ' row can be toggled only when its Status text contains "operational",
                            ' compared without case.
                            If p_ToolMode = EnuToolMode.TransferToDevice Then
                                dgvMain.Rows(rowIndex).Cells(dgvMain_Selected.Name).Value = Not CBool(dgvMain.Rows(rowIndex).Cells(dgvMain_Selected.Name).Value) ' When you access the value of a checkbox, the cell is not yet updated. The value you get, in this moment is the old one so is the opposite of what are you going to set.
                                ' CommitEdit pushes the toggled checkbox value into the bound row
                                ' at once instead of waiting for the cell to lose focus.
                                dgvMain.CommitEdit(DataGridViewDataErrorContexts.Commit)
                            Else
                                Dim strStatus As String = GetStr(dgvMain.Rows(e.RowIndex).Cells(dgvMain_Status.Name).Value, "", "")
                                If strStatus.ToLower.Contains("operational") Then
                                    dgvMain.Rows(rowIndex).Cells(dgvMain_Selected.Name).Value = Not CBool(dgvMain.Rows(rowIndex).Cells(dgvMain_Selected.Name).Value) ' When you access the value of a checkbox, the cell is not yet updated. The value you get, in this moment is the old one so is the opposite of what are you going to set.
                                    dgvMain.CommitEdit(DataGridViewDataErrorContexts.Commit)
                                End If
                            End If
                        Catch ex As Exception
                            Call ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, "Column: " & dgvMain.Columns(columnIndex).Name & "-> " & ex.Message, False)
                        End Try
                    Case dgvMain_DHCPEnabled.Name          ' User press the column 'DHCPEnabled'.
                        Try
                            Dim cellBackColor As Color = Color.White
                            ' Here the edit is committed before the read, so Value already holds
                            ' the new state. For example, ticking DHCP reads "TRUE" and paints the
                            ' IP address, mask and router cells with the disabled color, so clicks
                            ' on them are ignored. Unticking paints them white again.
                            dgvMain.CommitEdit(DataGridViewDataErrorContexts.Commit)
                            If dgvMain.Rows(rowIndex).Cells(dgvMain_DHCPEnabled.Name).Value.ToString.ToUpper = "TRUE" Then cellBackColor = COLOR_DGV_CELL_DISABLED
                            dgvMain.Rows(rowIndex).Cells(dgvMain_IPAddress.Name).Style.BackColor = cellBackColor
                            dgvMain.Rows(rowIndex).Cells(dgvMain_IPMask.Name).Style.BackColor = cellBackColor
                            dgvMain.Rows(rowIndex).Cells(dgvMain_IPRouter.Name).Style.BackColor = cellBackColor
                        Catch ex As Exception
                            Call ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, "Column: " & dgvMain.Columns(columnIndex).Name & "-> " & ex.Message, False)
                        End Try
                    Case dgvMain_ForceBootDownload.Name,
                         dgvMain_ForceMainDownload.Name    ' User press the column 'ForceBootDownload' or 'ForceMainDownload'.
                        Try
                            dgvMain.CommitEdit(DataGridViewDataErrorContexts.Commit)
                            ' Boot download uses load-operation index 0 and main download uses
                            ' index 1. Each index is paired with its matching operation type.
                            Dim columnTypeIndex As Integer = If(dgvMain.Columns(columnIndex).Name = dgvMain_ForceBootDownload.Name, 0, 1)
                            Dim columnLoadOperationType As EnuOperationType = If(dgvMain.Columns(columnIndex).Name = dgvMain_ForceBootDownload.Name, EnuOperationType.DownloadBootCode, EnuOperationType.DownloadMainCode)
                            Dim isChecked As Boolean = GetBln(dgvMain.Rows(rowIndex).Cells(columnIndex).Value, False, False)
                            ' The selected row, not necessarily the clicked one, becomes
                            ' m_deviceListRow. It stays in that shared field for the worker's
                            ' completion handler to read later.
                            m_deviceListRow = GetSelectedDataRow()
                            If m_deviceListRow IsNot Nothing AndAlso pobjControllerInfo IsNot Nothing Then
                                pobjControllerInfo.UpdateFromDatarow(m_deviceListRow)
                                ' The operation is stored as "Not Started" with the checkbox
                                ' state. The action string and its display are rebuilt, and then
                                ' everything is copied back into the data row.
                                pobjControllerInfo.InserUpdateLoadOperationDT(columnTypeIndex, "", "Not Started", columnLoadOperationType, isChecked)
                                pobjControllerInfo.UpdateLoadActionString()
                                pobjControllerInfo.UpdateLoadActionDisplay()
                                pobjControllerInfo.UpdateToDatarow(m_deviceListRow)
                                Utils_DS.DeviceList.Merge(m_deviceListRow.Table)
                                Utils_DS.DeviceList.AcceptChanges()
                            End If
                        Catch ex As Exception
                            Call ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, "Column: " & dgvMain.Columns(columnIndex).Name & "-> " & ex.Message, False)
                        End Try
                End Select
            End If
        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub ' DgvMain_CellContentClick event.
    ''' <summary>
    ''' Only changes in the Selected column recompute whether Next may be enabled. The result is
    ''' passed on through Button_Next_Enabled.
    ''' </summary>
    Private Sub DgvMain_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles dgvMain.CellValueChanged
        Try
            If e IsNot Nothing AndAlso e.ColumnIndex > 0 Then
                If e.ColumnIndex = dgvMain_Selected.Index Then
                    Dim result As String = EnableNextButton()
                    RaiseEvent Button_Next_Enabled(result)
                End If
            End If
        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub
    ''' <summary>
    ''' Any selection change re-evaluates the Delete, Edit and Get-info buttons.
    ''' </summary>
    Private Sub DgvMain_SelectionChanged(sender As Object, e As EventArgs) Handles dgvMain.SelectionChanged
        Try
            Call EnableDeleteGetDeviceInfoButton()
        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ' TsbImport
    Private Sub TsbImport_Click(sender As Object, e As EventArgs) Handles tsbImport.Click
        ' The import dialog works on DeviceList directly. After it closes, whatever its result,
        ' Validate is disabled, validation is requested, and the Next-button state is recomputed.
        Try
            Dim dlgImport As frmImportExcel = New frmImportExcel(Utils_DS.DeviceList)
            If dlgImport IsNot Nothing Then
                dlgImport.ShowDialog()
                dlgImport.Dispose()
                dlgImport = Nothing

                btnValidate.Enabled = False
                RaiseEvent Validation_Requested()

                Dim result As String = EnableNextButton()
                RaiseEvent Button_Next_Enabled(result)
            End If
        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ' TsbExport
    Private Sub TsbExport_Click(sender As Object, e As EventArgs) Handles tsbExport.Click
        Try
            ' Pending edits are committed first so the export dialog reads the table in its
            ' committed state.
            Dim ExportExcel As FrmExportExcel = New FrmExportExcel
            If ExportExcel IsNot Nothing Then
                Utils_DS.DeviceList.AcceptChanges()
                ExportExcel.DtDeviceList = Utils_DS.DeviceList
                ExportExcel.ShowDialog()
                ExportExcel.Dispose()
                ExportExcel = Nothing
            End If
        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ' TsbDelete
    Private Sub TsbDelete_Click(sender As Object, e As EventArgs) Handles tsbDelete.Click
        ' A whole-row selection leads to deletion. Otherwise, selected cells are only cleared.
        ' Both called methods confirm first and catch their own errors.
        If dgvMain.SelectedRows.Count > 0 Then
            Call DeleteSelectedDataGridRow()
        ElseIf dgvMain.SelectedCells.Count > 0 Then
            Call ClearSelectedDataGridCell()
        End If
    End Sub

    ' BtnSelectAll
    Private Sub BtnSelectAll_Click(sender As Object, e As EventArgs) Handles btnSelectAll.Click
        Try
            ' Pending edits are committed before the loop. The selection changes are committed
            ' again afterwards, so the table has no pending changes when Next is evaluated.
            Utils_DS.DeviceList.AcceptChanges()

            For Each dtRow As Utils_DS.DeviceListRow In Utils_DS.DeviceList.Rows
                ' The same mode rule as a click in the Selected column applies: every row in
                ' transfer-to-device mode, otherwise only rows whose Status contains
                ' "operational".
                If p_ToolMode = EnuToolMode.TransferToDevice Then
                    dtRow.Selected = True
                Else
                    If dtRow.Status.ToLower.Contains("operational") Then
                        dtRow.Selected = True
                    End If
                End If
            Next
            Utils_DS.DeviceList.AcceptChanges()

            Dim result As String = EnableNextButton()
            RaiseEvent Button_Next_Enabled(result)
        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ' BtnUnselectAll
    Private Sub BtnUnselectAll_Click(sender As Object, e As EventArgs) Handles btnUnselectAll.Click
        Try
            ' Mirrors BtnSelectAll_Click. The same rows, chosen by the same mode and status rule,
            ' are unticked, with commits before and after and a Next-button update.
            Utils_DS.DeviceList.AcceptChanges()

            For Each dtRow As Utils_DS.DeviceListRow In Utils_DS.DeviceList.Rows
                If p_ToolMode = EnuToolMode.TransferToDevice Then
                    dtRow.Selected = False
                Else
                    If dtRow.Status.ToLower.Contains("operational") Then
                        dtRow.Selected = False
                    End If
                End If
            Next
            Utils_DS.DeviceList.AcceptChanges()
            Dim result As String = EnableNextButton()
            RaiseEvent Button_Next_Enabled(result)
        Catch ex As Exception
            Call ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub
#End Region

#End Region

End Class ' FrmDeviceList class.
