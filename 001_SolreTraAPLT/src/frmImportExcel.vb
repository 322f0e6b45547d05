''' <summary>
''' A form for loading a device list from an Excel workbook into the device list table passed in
''' when the form is created. On load, the format combo is filled and a default format is chosen.
''' Browse picks a .xlsx file. OK reads the path from the text box, takes the import mode from the
''' radio buttons, and uses the combo index to pick a matching loader and importer pair. Every
''' importer writes into the shared m_dtDeviceList and reports progress through lblProgress and
''' pgbProgress.
''' </summary>
Public Class frmImportExcel

    Private m_ImportFilename As String = ""
    Private m_dtDeviceList As Utils_DS.DeviceListDataTable = Nothing
    Private m_ImportType As Integer = 0

    Friend Sub New(ByRef dtDeviceList As Utils_DS.DeviceListDataTable)

        ' This call is required by the designer.
        Try
            InitializeComponent()
            ' The field holds the same table object the caller passed, so every later import in
            ' DoImport targets the caller's table.
            m_dtDeviceList = dtDeviceList
        Catch ex As Exception
            ErrHnd(Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName,
                   Reflection.MethodInfo.GetCurrentMethod.Name,
                   ex.Message, False)
        End Try
    End Sub

    Private Sub InitForm()
        Try
            ' Any earlier result indicator is hidden here; DoImport shows it again only after a
            ' successful load.
            tlpProgress.Visible = True
            Me.picResult.Visible = False
            lblResult.Visible = False
            txtFilename.Text = ""
            ' Option 01 is the default, which DoImport turns into import mode 0.
            rdbOption01.Checked = True

            With cmbType
                .Items.Clear()
                .Items.Add("01 Import Basic (only main columns)")
                .Items.Add("02 Import Complete (all columns)")
                .Items.Add("03 Import for 'Read/Write Attributes'")

                ' Both transfer modes preselect index 1, the complete import. Any other tool mode
                ' preselects index 2, the read/write attributes import.
                If p_ToolMode = EnuToolMode.TransferToDevice Or p_ToolMode = EnuToolMode.TransferToComputer Then
                    .SelectedIndex = 1
                Else
                    .SelectedIndex = 2
                End If
            End With

        Catch ex As Exception
            ErrHnd(Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName,
                   Reflection.MethodInfo.GetCurrentMethod.Name,
                   ex.Message, False)
        End Try

    End Sub

    Private Sub BrowseImportFilename()
        Try

            ' When no import folder is set, the blank import path is used instead.
            Dim strImportFolderPath As String = If(String.IsNullOrEmpty(pInitSettings.ImportFolderPath), pGlobalInfo.BlankImportPath, pInitSettings.ImportFolderPath)
            ' A failure to create the folder is ignored on purpose, so the dialog still opens.
            Try
                If Not IO.Directory.Exists(strImportFolderPath) Then
                    IO.Directory.CreateDirectory(strImportFolderPath)
                End If
            Catch ex As Exception
            End Try

            OpenFileDialog.FileName = ""
            OpenFileDialog.Title = "Please select the Excel file."
            OpenFileDialog.Multiselect = False
            OpenFileDialog.Filter = "Excel (.xlsx)|*.xlsx"
            OpenFileDialog.FilterIndex = 1
            OpenFileDialog.InitialDirectory = strImportFolderPath

            ' If a file was picked before and still exists, the dialog reopens at that file and
            ' folder instead of the default folder.
            If m_ImportFilename.Length > 0 Then
                If IO.File.Exists(m_ImportFilename) Then
                    OpenFileDialog.InitialDirectory = GetPath(m_ImportFilename)
                    OpenFileDialog.FileName = m_ImportFilename
                End If
            End If

            If OpenFileDialog.ShowDialog(Me) = DialogResult.OK Then
                If OpenFileDialog.FileName.Length > 0 Then
                    m_ImportFilename = OpenFileDialog.FileName
                    txtFilename.Text = m_ImportFilename
                End If
            End If

        Catch ex As Exception
            ErrHnd(Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName,
                   Reflection.MethodInfo.GetCurrentMethod.Name,
                   ex.Message, False)
        End Try
    End Sub

    Private Sub DoImport()
        Try
            Dim bImported As Boolean = False
            Me.picResult.Visible = False
            lblResult.Visible = False
            ' The path is taken from the text box, not from the last browse, so a hand-typed path
            ' is also imported.
            m_ImportFilename = txtFilename.Text
            ' If the file does not exist, nothing happens and no message is shown.
            If IO.File.Exists(m_ImportFilename) Then

                ' If neither radio button is checked, m_ImportType keeps its last value, which
                ' starts at 0.
                If rdbOption01.Checked Then
                    m_ImportType = 0
                ElseIf rdbOption02.Checked Then
                    m_ImportType = 1
                End If
                If m_ImportType >= 0 And m_ImportType <= 1 Then
                    ' Adding one maps combo indexes 0 to 2 onto cases 1 to 3. With no selection,
                    ' SelectedIndex is -1, giving 0, so no case matches and nothing is imported.
                    Select Case cmbType.SelectedIndex + 1
                        Case 1 '	"01 Import Basic (only main columns)"
                            Dim dtDeviceList As ImpExpExcel_DS.ieDeviceList01DataTable = LoadDeviceList01DTFromExcel(m_ImportFilename, p_DeviceViewType)
                            ' A loader that returns Nothing causes a silent skip, and the result
                            ' indicator stays hidden.
                            If dtDeviceList IsNot Nothing Then
                                ImportDeviceList01DT(m_dtDeviceList, dtDeviceList, m_ImportType, lblProgress, pgbProgress, p_DeviceViewType)
                                ' The temporary Excel table is disposed right after merging, since
                                ' only m_dtDeviceList keeps the data.
                                dtDeviceList.Dispose()
                                dtDeviceList = Nothing
                                bImported = True
                            End If

                        Case 2 '	"02 Import Complete (all columns)"
                            Dim dtDeviceList As ImpExpExcel_DS.ieDeviceList02DataTable = LoadDeviceList02DTFromExcel(m_ImportFilename, p_DeviceViewType)
                            If dtDeviceList IsNot Nothing Then
                                ImportDeviceList02DT(m_dtDeviceList, dtDeviceList, m_ImportType, lblProgress, pgbProgress, p_DeviceViewType)
                                dtDeviceList.Dispose()
                                dtDeviceList = Nothing
                                bImported = True
                            End If
                        Case 3 '	"03 Import for 'Read/Write Attributes'"
                            Dim dtDeviceList As ImpExpExcel_DS.ieDeviceList03DataTable = LoadDeviceList03DTFromExcel(m_ImportFilename, p_DeviceViewType)
                            If dtDeviceList IsNot Nothing Then
                                ImportDeviceList03DT(m_dtDeviceList, dtDeviceList, m_ImportType, lblProgress, pgbProgress, p_DeviceViewType)
                                dtDeviceList.Dispose()
                                dtDeviceList = Nothing
                                bImported = True
                            End If
                    End Select
                    ' bImported only records that a table was loaded and its importer ran. It does
                    ' not check what the importer changed.
                    If bImported Then
                        Me.picResult.Visible = True
                        lblResult.Visible = True
                    End If
                End If
            End If
        Catch ex As Exception
            ErrHnd(Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName,
                   Reflection.MethodInfo.GetCurrentMethod.Name,
                   ex.Message, False)
        End Try

    End Sub

    Private Sub frmImportExcel_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Each time the form loads, it is reset to defaults, but m_ImportFilename is kept so
        ' Browse can reopen the last file.
        InitForm()
    End Sub

    Private Sub btnBrowse_Filename_Click(sender As Object, e As EventArgs) Handles btnBrowse_Filename.Click
        BrowseImportFilename()
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' Import runs on the OK click without closing the form, so several imports can be done in
        ' a row.
        DoImport()
    End Sub

End Class
