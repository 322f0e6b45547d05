''' <summary>
''' Exports a device list table to an .xlsx file. On load, the form shows the progress panel, hides
''' the result indicators, proposes a timestamped filename in the configured export folder (or a
''' fallback path when no folder is set), and preselects an export type based on the tool mode. The
''' browse button lets the user pick a different target through the save dialog. OK maps the chosen
''' type to one of three builders, each of which turns the assigned device list into a DataTable.
''' That table is then saved to the named file.
''' </summary>
Public Class FrmExportExcel

  Private mdtDeviceList As Utils_DS.DeviceListDataTable
  ''' <summary>
  ''' Must be assigned before OK is pressed, because DoExport reads only the backing field and shows
  ''' a message if it is empty or Nothing.
  ''' </summary>
  Public Property DtDeviceList As Utils_DS.DeviceListDataTable
    Get
      DtDeviceList = mdtDeviceList
    End Get
    Set(ByVal value As Utils_DS.DeviceListDataTable)
      mdtDeviceList = value
    End Set
  End Property

  Private Sub InitForm()
    Try
      tlpProgress.Visible = True
      picResult.Visible = False
      lblResult.Visible = False

      Dim sExportFolderPath As String = If(String.IsNullOrEmpty(pInitSettings.ExportFolderPath), pGlobalInfo.BlankExportPath, pInitSettings.ExportFolderPath)

      ' Any failure to create the folder is swallowed, so the proposed filename can still point at
      ' a folder that does not exist.
      Try
        If Not IO.Directory.Exists(sExportFolderPath) Then
          IO.Directory.CreateDirectory(sExportFolderPath)
        End If
      Catch ex As Exception
      End Try

      ' The timestamp has one-second resolution, so two forms opened within the same second
      ' propose the same name.
      txtFilename.Text = sExportFolderPath & "\Exp_DeviceList_" & Format(Date.Now, "yyyyMMdd_HHmmss") & ".xlsx"

      With cmbType
        .Items.Clear()
        .Items.Add("01 Export Basic (only main columns)")
        .Items.Add("02 Export Complete (all columns)")
        .Items.Add("03 Export for 'Read/Write Attributes'")

        ' Both transfer modes default to the basic export at index 0. Every other mode defaults to
        ' the read/write attributes export at index 2.
        If (p_ToolMode = EnuToolMode.TransferToDevice) Or (p_ToolMode = EnuToolMode.TransferToComputer) Then
          .SelectedIndex = 0
        Else
          .SelectedIndex = 2
        End If
      End With
    Catch ex As Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
    End Try
  End Sub

  Private Sub BrowseExportFilename()
    Try
      SaveFileDialog.Title = "Please select the Excel file."
      SaveFileDialog.Filter = "Excel (.xlsx)|*.xlsx"
      SaveFileDialog.FilterIndex = 1

      ' When a name is already entered, the dialog opens in that file's folder with the name minus
      ' its extension. Otherwise it opens in a fixed temp folder.
      If txtFilename.Text.Length > 0 Then
        SaveFileDialog.InitialDirectory = GetPath(txtFilename.Text)
        SaveFileDialog.FileName = GetFilenameWithoutExt(txtFilename.Text)
      Else
        SaveFileDialog.InitialDirectory = "C:\Temp"
      End If

      If SaveFileDialog.ShowDialog(Me) = DialogResult.OK Then
        If SaveFileDialog.FileName.Length > 0 Then
          txtFilename.Text = SaveFileDialog.FileName
        End If
      End If
    Catch ex As Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
    End Try
  End Sub

  Private Sub DoExport()
    Try
      picResult.Visible = False
      lblResult.Visible = False

      If Not (mdtDeviceList Is Nothing) AndAlso mdtDeviceList.Rows.Count > 0 Then
        Dim dt As DataTable = Nothing
        ' The combo index is zero-based while the builders are numbered from 1, so index 2 selects
        ' type 3. With no selection the index is -1, type 0 matches no case, and dt stays Nothing.
        Dim iExportType As Integer = cmbType.SelectedIndex + 1

        Select Case iExportType
          Case 1
            dt = ExportDeviceList01DT(txtFilename.Text, mdtDeviceList, lblProgress, pgbProgress, p_DeviceViewType)

          Case 2
            dt = ExportDeviceList02DT(txtFilename.Text, mdtDeviceList, lblProgress, pgbProgress, p_DeviceViewType)

          Case 3
            dt = ExportDeviceList03DT(txtFilename.Text, mdtDeviceList, lblProgress, pgbProgress, p_DeviceViewType)
        End Select

        ' A builder that returns Nothing leads to the invalid-table message instead of a save.
        If Not dt Is Nothing Then
          Dim sFilename As String
          Dim sResult As String

          sFilename = txtFilename.Text
          ' The wait cursor covers only the save, not the table building above it.
          Me.Cursor = Cursors.WaitCursor

          sResult = SaveDTToExcel(dt, sFilename, iExportType, p_DeviceViewType)
          Me.Cursor = Cursors.Default
        Else
          MsgBox("The datatable to be exported is invalid (=nothing).", MsgBoxStyle.Exclamation, "Export to Excel")
        End If
      Else
        MsgBox("There are no rows to be exported.", MsgBoxStyle.Exclamation, "Export to Excel")
      End If
    Catch ex As Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
    End Try
  End Sub

#Region "Main form"
  ''' <summary>
  ''' Load is the only caller of InitForm, so the filename and default type are set once per form
  ''' instance.
  ''' </summary>
  Private Sub FrmExportExcel_Load(sender As Object, e As EventArgs) Handles Me.Load
    InitForm()
  End Sub

  Private Sub BtnBrowse_Filename_Click(sender As Object, e As EventArgs) Handles btnBrowse_Filename.Click
    BrowseExportFilename()
  End Sub

  Private Sub BtnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
    DoExport()
  End Sub
#End Region
End Class
