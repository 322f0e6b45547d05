' Handles the device list grid's interaction. It adds a device through a dialog, colours cells by
' read-only state, download status and lock or DHCP flags, blocks edits on the same conditions,
' and drives three right-click menus for boolean, CAF file and text columns. A right mouse press
' records the clicked column in mintPopupCellIndex and picks which menu the grid shows. The menu's
' Opening handler then enables its items, and the check, clear, paste and browse actions pass that
' column index to shared grid helpers. Painting and edit blocking test the same row flags, so a
' condition added to one usually belongs in the other. Most handlers route exceptions to ErrHnd
' with the class and method name rather than letting them propagate.
Partial Public Class FrmDeviceList
  Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' Stores the chosen index in the shared p_DeviceViewType before LoadCustomViewColumn runs, so
  ''' the field and the visible columns stay in step; a cleared combo gives -1, which is passed on
  ''' unchanged.
  ''' </summary>
  Private Sub TscViewCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TscViewCombo.SelectedIndexChanged
    Try

      p_DeviceViewType = TscViewCombo.SelectedIndex

      LoadCustomViewColumn(p_DeviceViewType)

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
    End Try
  End Sub

  Private Sub TsbAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbAdd.Click
    Try

      Dim frm As FrmAddDevice = Nothing

      ' The dialog receives the DeviceList table itself, not a copy of its rows.
      frm = New FrmAddDevice(Utils_DS.DeviceList)
      If (frm IsNot Nothing) Then

        ' The bus type must be set before ShowDialog so the dialog can use it while the user fills
        ' it in.
        frm.ComunicationBusType = p_ComunicationBusType

        frm.ShowDialog()

        ' Only an OK result adds a row; Cancel or closing the dialog leaves the table untouched.
        If (frm.DialogResult = System.Windows.Forms.DialogResult.OK) Then
          Dim pDevice As Utils_DS.DeviceListRow = Nothing

          ' NewDeviceListRow gives a detached row with the table's schema; UpdateToDatarow must
          ' fill it before AddDeviceListRow attaches it, or the row is added with default values.
          pDevice = Utils_DS.DeviceList.NewDeviceListRow

          ' The form-level pobjControllerInfo is overwritten with the dialog's result on every
          ' successful add.
          pobjControllerInfo = frm.ControllerInfo
          pobjControllerInfo.UpdateToDatarow(pDevice)

          Utils_DS.DeviceList.AddDeviceListRow(pDevice)
          ' AcceptChanges marks the new row Unchanged, so later change tracking on the table does
          ' not see it as Added.
          Utils_DS.DeviceList.AcceptChanges()

        End If

        ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here
        ' after its results have been read.
        frm.Dispose()
        frm = Nothing

        ' Runs after every dialog, whether the user pressed OK or not.
        EnableDeleteGetDeviceInfoButton(False)

      End If

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
    End Try
  End Sub

  ''' <summary>
  ''' Having this handler stops the grid from showing its default data-error dialog; the error only
  ''' goes to the console.
  ''' </summary>
  Private Sub DgvMain_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles dgvMain.DataError
    Try
      Console.WriteLine(e.Exception.Message)
    Catch ex As Exception
      ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
    End Try
  End Sub

  Private Sub DgvMain_CellPainting(ByVal sender As Object, ByVal e As DataGridViewCellPaintingEventArgs) Handles dgvMain.CellPainting
    Try

      Dim result As System.Data.DataRow = Nothing
      Dim device As Utils_DS.DeviceListRow = Nothing

      Dim cellStyle As DataGridViewCellStyle = Nothing

      ' Header cells report index -1 and are left to default painting.
      If (e.ColumnIndex < 0 Or e.RowIndex < 0) Then Return

      ' Any column whose name begins with this six-character prefix is skipped, so it keeps the
      ' grid's default colours.
      If (Strings.Left(dgvMain.Columns(e.ColumnIndex).Name, 6) = "_dgv_v") Then
        'For the 3 filler columns as Blank it not to be painted so leave now
        ' these columns used to take unwanted from right side of row
      Else


        ' Bitwise test of the cell state flags; read-only cells start from the disabled style and
        ' only the download status column can override it.
        If (e.State And DataGridViewElementStates.ReadOnly) = DataGridViewElementStates.ReadOnly Then
          'Read only cells
          cellStyle = m_DisabledCellStyle

          Select Case e.ColumnIndex
            Case Is = Me.dgvMain_DownloadStatus.Index
              'Logic for the download status change
              Dim downloadStatus As String = e.Value.ToString.ToLower
              Select Case downloadStatus
                Case Is = "download completed", "download completed & activated", "upload completed"
                  cellStyle = New DataGridViewCellStyle With {
                      .BackColor = Color.FromArgb(22, 181, 51),
                      .ForeColor = Color.Black
                  }
                Case Is = "download completed, activation pending"
                  cellStyle = New DataGridViewCellStyle With {
                      .BackColor = Color.FromArgb(226, 255, 12),
                      .ForeColor = Color.Black
                  }
                Case Else
                  ' A status holding both in-progress and failure words, such as "verification
                  ' failed", is painted red. A status
                  ' matching neither list keeps the disabled style set above.
                  If (downloadStatus.Contains("starting") Or downloadStatus.Contains("progress") Or downloadStatus.Contains("verification") Or downloadStatus.Contains("initiating") Or downloadStatus.Contains("retrieving status") Or downloadStatus.Contains("transferring")) And Not (downloadStatus.Contains("skipped") Or downloadStatus.Contains("error") Or downloadStatus.Contains("failed")) Then
                    cellStyle = New DataGridViewCellStyle With {
                        .BackColor = Color.LightYellow,
                        .ForeColor = Color.Black
                    }
                  ElseIf downloadStatus.Contains("skipped") Or downloadStatus.Contains("error") Or downloadStatus.Contains("failed") Then
                    cellStyle = New DataGridViewCellStyle With {
                        .BackColor = Color.Red,
                        .ForeColor = Color.White
                    }
                  End If
              End Select

          End Select

          ' Only back and fore colours are copied onto the painting style; font, alignment and
          ' formatting stay as the grid set them.
          If (cellStyle IsNot Nothing) Then
            e.CellStyle.BackColor = cellStyle.BackColor
            e.CellStyle.ForeColor = cellStyle.ForeColor
          End If

        Else

          'Editable Cells
          cellStyle = m_EditableCellStyle

          Select Case e.ColumnIndex
            Case Is = Me.dgvMain_Selected.Index
              ' A status without "operational", including an empty one read as "", greys the
              ' Selected checkbox in every tool mode except ClearDeviceList, which lets any row be
              ' picked.
              If GetStr(dgvMain.Rows(e.RowIndex).Cells(Me.dgvMain_Status.Name).Value, "", "").ToLower.Contains("operational") = False Then
                If p_ToolMode <> eToolMode.ClearDeviceList Then
                  cellStyle = m_DisabledCellStyle
                End If

              End If

            Case Is = Me.dgvMain_ForceBootDownload.Index
              ' A locked boot download greys its force checkbox; CellBeginEdit cancels editing on
              ' the same flag.
              If GetBln(dgvMain.Rows(e.RowIndex).Cells(Me.dgvMain_BootDownloadLocked.Name).Value, False, False) Then
                cellStyle = m_DisabledCellStyle
              End If

            Case Is = Me.dgvMain_ForceMainDownload.Index
              If GetBln(dgvMain.Rows(e.RowIndex).Cells(Me.dgvMain_MainDownloadLocked.Name).Value, False, False) Then
                cellStyle = m_DisabledCellStyle
              End If

            ' With DHCP enabled, all three static IP fields are shown as disabled, matching the
            ' edit cancel below.
            Case Is = Me.dgvMain_IPAddress.Index, Me.dgvMain_IPMask.Index, Me.dgvMain_IPRouter.Index
              If GetBln(dgvMain.Rows(e.RowIndex).Cells(Me.dgvMain_DHCPEnabled.Name).Value, False, False) Then
                cellStyle = m_DisabledCellStyle
              End If

          End Select
          If (cellStyle IsNot Nothing) Then
            e.CellStyle.BackColor = cellStyle.BackColor
            e.CellStyle.ForeColor = cellStyle.ForeColor
          End If
        End If

      End If

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
    End Try
  End Sub
  ''' <summary>
  ''' Mirrors the painting rules: each condition that greys a cell there cancels its edit here.
  ''' </summary>
  Private Sub DgvMain_CellBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs) Handles dgvMain.CellBeginEdit
    Try

      Dim rowIdx As Integer = e.RowIndex
      Dim colIdx As Integer = e.ColumnIndex

      'make the cell not editable due to it is static means disable
      If (dgvMain.Rows(rowIdx).Cells(colIdx).Style.BackColor = COLOR_DGV_CELL_DISABLED) Then
        ' Exit Sub skips the column checks; one disabled colour match is enough to block the edit.
        e.Cancel = True
        Exit Sub
      End If

      ' Matches on column name, whereas painting matches on column index; both must be updated if
      ' a column is added.
      Select Case dgvMain.Columns(colIdx).Name

        Case Me.dgvMain_ForceBootDownload.Name
          ' Assigning the lock value directly also sets Cancel to False for an unlocked row, so
          ' the edit goes ahead.
          e.Cancel = GetBln(dgvMain.Rows(rowIdx).Cells(Me.dgvMain_BootDownloadLocked.Name).Value, False, False)

        Case Me.dgvMain_ForceMainDownload.Name
          e.Cancel = GetBln(dgvMain.Rows(rowIdx).Cells(Me.dgvMain_MainDownloadLocked.Name).Value, False, False)

        Case Me.dgvMain_IPAddress.Name
          ' The IP address, mask and router cases all test the same DHCP flag.
          e.Cancel = GetBln(dgvMain.Rows(rowIdx).Cells(Me.dgvMain_DHCPEnabled.Name).Value, False, False)

        Case Me.dgvMain_IPMask.Name
          e.Cancel = GetBln(dgvMain.Rows(rowIdx).Cells(Me.dgvMain_DHCPEnabled.Name).Value, False, False)

        Case Me.dgvMain_IPRouter.Name
          e.Cancel = GetBln(dgvMain.Rows(rowIdx).Cells(Me.dgvMain_DHCPEnabled.Name).Value, False, False)

        Case Me.dgvMain_Selected.Name
          ' Same "operational" and ClearDeviceList rule as painting, so a greyed Selected box
          ' cannot be toggled.
          If GetStr(dgvMain.Rows(e.RowIndex).Cells(Me.dgvMain_Status.Name).Value, "", "").ToLower.Contains("operational") = False Then
            If p_ToolMode <> eToolMode.ClearDeviceList Then
              e.Cancel = True
            End If
          End If

      End Select

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
    End Try
  End Sub

  Private Sub BtnValidate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnValidate.Click
    Try
      ' The button is disabled before the event is raised, so repeated clicks cannot raise it
      ' again until something re-enables the button.
      btnValidate.Enabled = False
      RaiseEvent Validation_Requested()

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
    End Try
  End Sub

  ''' <summary>
  ''' One handler serves all three strips; it recomputes the single-column test because the
  ''' selection may have changed since the mouse press.
  ''' </summary>
  Private Sub ContextMenuGrid_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles _
      ContextMenu_TextColumn.Opening,
      ContextMenu_CAFColumn.Opening,
      ContextMenu_BoolColumn.Opening

    Try
      Dim bInclusive As Boolean = True

      ' Example: popup column 5 with selected cells in columns 5, 5 and 7 gives False at the third
      ' cell; with no selection at all the result is also False.
      Dim sameCol As Integer = mintPopupCellIndex

      If dgvMain.SelectedCells.Count > 0 Then

        For Each dgvcell As DataGridViewCell In dgvMain.SelectedCells
          If dgvcell.ColumnIndex <> sameCol Then
            bInclusive = False
            Exit For
          End If
        Next

      Else
        bInclusive = False
      End If

      'menu specific actions
      If sender Is ContextMenu_CAFColumn Then
        ' A mixed selection disables the whole CAF or text strip, while the boolean strip instead
        ' disables its four items one by one.
        ContextMenu_CAFColumn.Enabled = bInclusive
        ' The copy and paste enablers then refine individual items inside the already enabled
        ' strip.
        EnableCAF_Copy()
        EnableCAF_Paste()

      ElseIf sender Is ContextMenu_TextColumn Then
        ContextMenu_TextColumn.Enabled = bInclusive
        EnableText_Copy()
        EnableText_Paste()

      ElseIf sender Is ContextMenu_BoolColumn Then
        tsmCheckSelected.Enabled = bInclusive
        tsmCheckAll.Enabled = bInclusive
        tsmUncheckSelected.Enabled = bInclusive
        tsmUncheckAll.Enabled = bInclusive

      End If

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
    End Try
  End Sub

  ''' <summary>
  ''' The grid opens its ContextMenuStrip after the mouse press, so the strip assigned here is the
  ''' one that appears for this right-click.
  ''' </summary>
  Private Sub DgvMain_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles dgvMain.MouseDown

    'Select rows when opening the context menu

    'On mouse down we simply select the cell upon which the mouse cursor hovered upon
    ' So that we can retrieve its selection for future usage, in the context menu

    'First, we test which cell has been clicked,
    'usually we just would like to hit column or row header, or data cells

    If e.Button = Windows.Forms.MouseButtons.Right Then

      Dim hti As DataGridView.HitTestInfo = dgvMain.HitTest(e.X, e.Y)
      ' Clicks outside cells and column headers, row headers included, leave the previous
      ' ContextMenuStrip and popup column unchanged.
      If hti.Type = DataGridViewHitTestType.Cell Or hti.Type = DataGridViewHitTestType.ColumnHeader Then

        'Get the cell and deposit it into a common variable
        mintPopupCellIndex = hti.ColumnIndex
        ' A read-only grid or column gets no menu, but mintPopupCellIndex still holds the clicked
        ' column.
        If dgvMain.ReadOnly Or dgvMain.Columns(mintPopupCellIndex).ReadOnly Then
          dgvMain.ContextMenuStrip = Nothing

        Else
          'check for the selected cells at least one and inclusive of the current colindex
          'call multi colums check
          Dim bInclusive As Boolean = True

          Dim sameCol As Integer = mintPopupCellIndex

          ' The same all-in-one-column test as the Opening handler; here it decides whether any
          ' strip is attached at all.
          If dgvMain.SelectedCells.Count > 0 Then

            For Each dgvcell As DataGridViewCell In dgvMain.SelectedCells
              If dgvcell.ColumnIndex <> sameCol Then
                bInclusive = False
                Exit For
              End If
            Next

          Else
            bInclusive = False
          End If


          If bInclusive = True Then

            ' The column name picks the strip: boolean flag columns, the CAF file column, or the
            ' four free-text columns.
            Select Case dgvMain.Columns(mintPopupCellIndex).Name

              Case Is = dgvMain_Selected.Name,
                    dgvMain_DHCPEnabled.Name,
                    dgvMain_ActivateAfterTransfer.Name,
                    dgvMain_EnableLogicWhenActivated.Name,
                    dgvMain_ForceBootDownload.Name,
                    dgvMain_ForceMainDownload.Name

                dgvMain.ContextMenuStrip = ContextMenu_BoolColumn

              Case Is = dgvMain_CAFfilename.Name

                dgvMain.ContextMenuStrip = ContextMenu_CAFColumn

              Case Is = dgvMain_ComputerName.Name,
                  dgvMain_SystemName.Name,
                  dgvMain_DeviceName.Name,
                  dgvMain_InstanceNumber.Name

                dgvMain.ContextMenuStrip = ContextMenu_TextColumn

              Case Else

                dgvMain.ContextMenuStrip = Nothing
                ' Resetting to -1 means later menu actions cannot target a column that has no
                ' menu.
                mintPopupCellIndex = -1

            End Select

          Else
            ' A selection spanning several columns gets no menu, though the clicked column stays
            ' recorded.
            dgvMain.ContextMenuStrip = Nothing
          End If

        End If


      ElseIf hti.Type = DataGridViewHitTestType.RowHeader Then

      End If

    End If

  End Sub

#Region "====================================== dgvMain Shortcut Menu ======================================"


  Private Sub TsmCheckSelected_Click(sender As System.Object, e As System.EventArgs) Handles tsmCheckSelected.Click
    'As build for the first set of booleans was complicated to define 
    ' afterwards find and pass the specific columns, rather than make the build
    ' general.
    ' set selected cells to "True"
    Try
      ' Passes the three IP column names and both force-download column names with the table; the
      ' check-all and uncheck-all actions pass only the force-download names.
      CheckDGVSelectedCell(dgvMain, True, mintPopupCellIndex,
                   dgvMain_IPAddress.Name,
                   dgvMain_IPMask.Name,
                   dgvMain_IPRouter.Name,
                   dgvMain_ForceBootDownload.Name,
                   dgvMain_ForceMainDownload.Name,
                   Utils_DS.DeviceList)

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
    End Try
  End Sub


  Private Sub TsmCheckAll_Click(sender As System.Object, e As System.EventArgs) Handles tsmCheckAll.Click
    'As build for the first set of booleans was complicated to define 
    ' afterwards find and pass the specific columns, rather than make the build
    ' general.
    'set All cells to "True"

    Try
      CheckDGVAllCell(dgvMain, True, mintPopupCellIndex,
                      dgvMain_ForceBootDownload.Name,
                      dgvMain_ForceMainDownload.Name,
                      Utils_DS.DeviceList)

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
    End Try
  End Sub


  Private Sub TsmUncheckSelected_Click(sender As System.Object, e As System.EventArgs) Handles tsmUncheckSelected.Click
    'As build for the first set of booleans was complicated to define 
    ' afterwards find and pass the specific columns, rather than make the build
    ' general.
    'set selected cells to "False"
    Try
      ' Same arguments as the check action, with False as the value to write.
      CheckDGVSelectedCell(dgvMain, False, mintPopupCellIndex,
                           dgvMain_IPAddress.Name,
                           dgvMain_IPMask.Name,
                           dgvMain_IPRouter.Name,
                           dgvMain_ForceBootDownload.Name,
                           dgvMain_ForceMainDownload.Name,
                           Utils_DS.DeviceList)

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
    End Try
  End Sub


  Private Sub TsmUncheckAll_Click(sender As System.Object, e As System.EventArgs) Handles tsmUncheckAll.Click
    'As build for the first set of booleans was complicated to define 
    ' afterwards find and pass the specific columns, rather than make the build
    ' general.
    'set  All cells to "False"
    Try

      CheckDGVAllCell(dgvMain, False, mintPopupCellIndex,
                      dgvMain_ForceBootDownload.Name,
                      dgvMain_ForceMainDownload.Name,
                      Utils_DS.DeviceList)

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
    End Try
  End Sub


  Private Sub TsmApplySelected_Click(sender As System.Object, e As System.EventArgs)
    'Variant handled in specific menu items

    Try
      ' Passes True as the value for the cells in the popup column.
      ApplyDGVSelectedCell(dgvMain, True, mintPopupCellIndex)
    Catch ex As Exception
      ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
    End Try
  End Sub


  Private Sub TsmClearSelected_Click(sender As System.Object, e As System.EventArgs) Handles _
        tsmCAF_ClearSelected.Click,
        TsmText_ClearSelected.Click

    Try
      'Clears a cell of any listed text or an existing CAF
      ApplyDGVSelectedCell(dgvMain, Nothing, mintPopupCellIndex)

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
    End Try
  End Sub


  Private Sub TsmClearAll_Click(sender As System.Object, e As System.EventArgs) Handles _
        tsmCAF_ClearAll.Click,
        TsmText_ClearAll.Click

    Try
      'Clears a cell of any listed text or an existing CAF
      ApplyDGVAllCell(dgvMain, Nothing, mintPopupCellIndex)

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
    End Try
  End Sub
#End Region

#Region "====================================== Handle the managing of text items ======================================"

  Private Sub EnableCAF_Copy()

    Try
      'Only enable when a single cell is selected
      Dim boolValue As Boolean = False

      ' Exactly one selected cell, and it must be in the CAF column; zero or several selected
      ' cells disable Copy.
      If dgvMain.SelectedCells.Count = 1 Then
        Select Case dgvMain.SelectedCells(0).ColumnIndex
          Case Is = Me.dgvMain_CAFfilename.Index
            boolValue = True
        End Select
      End If

      tsmCAF_Copy.Enabled = boolValue

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
    End Try

  End Sub

  Private Sub EnableCAF_Paste()
    Try
      'Only enable when the clipboard contains text
      Dim boolValue As Boolean = False

      ' Checked when the menu opens; the clipboard can change before the click, so the paste
      ' handler checks again.
      If My.Computer.Clipboard.ContainsText Then
        boolValue = True
      End If

      tsmCAF_Paste.Enabled = boolValue

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
    End Try

  End Sub

  Private Sub EnableText_Copy()
    Try
      'Only enable when a single cell is selected
      Dim boolValue As Boolean = False

      ' Same single-cell rule as the CAF copy item, but for the four text columns.
      If dgvMain.SelectedCells.Count = 1 Then
        Select Case dgvMain.SelectedCells(0).ColumnIndex
          Case Is = Me.dgvMain_SystemName.Index,
                Me.dgvMain_ComputerName.Index,
                Me.dgvMain_DeviceName.Index,
                Me.dgvMain_InstanceNumber.Index
            boolValue = True
        End Select
      End If

      TsmText_Copy.Enabled = boolValue

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
    End Try

  End Sub
  Private Sub EnableText_Paste()
    Try
      'Only enable when the clipboard contains text
      Dim boolValue As Boolean = False

      If My.Computer.Clipboard.ContainsText Then
        boolValue = True
      End If

      TsmText_Paste.Enabled = boolValue

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
    End Try
  End Sub

  ''' <summary>
  ''' Returns 0 when text was placed, -99 when there is not exactly one selected cell, its column is
  ''' not listed, or it has no bound device row, and -999 on an exception.
  ''' </summary>
  Private Function SetClipboard(isCut As Boolean) As Integer
    'Return as INT in case we want to use alternate setups like 
    'copy list of selections to the clipboard

    SetClipboard = -99

    Try

      If dgvMain.SelectedCells.Count = 1 Then
        Dim intColIndex As Integer = 0
        Dim intRowIndex As Integer = 0

        'copy the text to the clipboard
        Dim strText As String = ""

        With dgvMain.SelectedCells(0)
          intColIndex = .ColumnIndex
          intRowIndex = .RowIndex
          ' A null cell value is copied as an empty string.
          If .Value IsNot Nothing Then strText = .Value.ToString
        End With

        Select Case intColIndex

          Case Is = Me.dgvMain_ComputerName.Index,
                Me.dgvMain_SystemName.Index,
                Me.dgvMain_DeviceName.Index,
                Me.dgvMain_InstanceNumber.Index,
                Me.dgvMain_CAFfilename.Index

            Dim pDevice As Utils_DS.DeviceListRow = Nothing

            'Get the bound device datarow from the grid
            Dim dRow As DataRow = CType(dgvMain.Rows(intRowIndex).DataBoundItem, DataRowView).Row
            If dRow IsNot Nothing Then pDevice = CType(dRow, Utils_DS.DeviceListRow)

            'Don't write to the clipboard until we verify a device exists against the row.
            'this prevent the logic from setting the cells and data not valid.
            If pDevice IsNot Nothing Then

              ' The clipboard is cleared before the non-empty check, so copying an empty cell
              ' leaves it empty and the paste items open disabled next time.
              My.Computer.Clipboard.Clear()
              If Not String.IsNullOrEmpty(strText) Then My.Computer.Clipboard.SetText(strText)

              SetClipboard = 0

            End If

        End Select
      Else
        'Clipboard not set when not exactly 1 cell is selected, -99 is returned
      End If

    Catch ex As Exception
      SetClipboard = -999
      ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
    End Try
  End Function

  ''' <summary>
  ''' Both copy items share this handler; the return code of SetClipboard is not used.
  ''' </summary>
  Private Sub TsmCAF_Copy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmCAF_Copy.Click, TsmText_Copy.Click
    'Copy a single cell to the clip board
    SetClipboard(False)
  End Sub


  Private Sub TsmCAF_Paste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmCAF_Paste.Click, TsmText_Paste.Click
    'Use the clipboard text to populate the selected cells
    Try
      ' Re-checks the clipboard at click time, since its contents may have changed after the menu
      ' opened.
      If My.Computer.Clipboard.ContainsText Then
        Dim strText As String = My.Computer.Clipboard.GetText()
        ' Writes the text to the selected cells of the popup column through the same helper the
        ' clear actions use.
        ApplyDGVSelectedCell(dgvMain, strText, mintPopupCellIndex)
      End If

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
    End Try

  End Sub


  Private Sub TsmCAF_BrowseFilename_Click(sender As System.Object, e As System.EventArgs) Handles tsmCAF_BrowseFilename.Click
    Try
      ' Runs only when the popup column is the CAF column, so the browse item does nothing when
      ' reached from another column.
      If mintPopupCellIndex = Me.dgvMain_CAFfilename.Index Then
        'Genuine CAF column
        If dgvMain.SelectedCells.Count > 0 Then
          If dgvMain.SelectedCells(0) IsNot Nothing Then
            Dim i As Integer = dgvMain.SelectedCells(0).RowIndex
            If mintPopupCellIndex >= 0 And i >= 0 Then
              If dgvMain.Rows(i).Cells(mintPopupCellIndex) IsNot Nothing Then
                Dim value As String = dgvMain.Rows(i).Cells(mintPopupCellIndex).Value.ToString

                OpenFileDialog.FileName = ""
                OpenFileDialog.Title = "Please select a .CAF file."
                OpenFileDialog.Multiselect = False
                OpenFileDialog.Filter = "CCT (.caf)|*.caf"
                OpenFileDialog.FilterIndex = 1

                ' The dialog starts at the current path only if that file still exists; otherwise
                ' it opens with no file name.
                If value.Length > 0 Then
                  If System.IO.File.Exists(value) Then OpenFileDialog.FileName = value
                End If

                ' The dialog result is not checked: Cancel leaves FileName at its starting value,
                ' so an existing path is written back unchanged, while an empty start writes
                ' nothing.
                OpenFileDialog.ShowDialog()
                If OpenFileDialog.FileName.Length > 0 Then
                  value = OpenFileDialog.FileName
                  ' The chosen path goes through ApplyDGVSelectedCell for the popup column, the
                  ' same route as paste, rather than only into row i.
                  ApplyDGVSelectedCell(dgvMain, value, mintPopupCellIndex)
                End If
              End If
            End If
          End If
        End If
      End If

    Catch ex As Exception
      ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
    End Try
  End Sub


#End Region

End Class
