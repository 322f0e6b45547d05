' Shows the shared application settings in a preferences dialog and writes them back when the user
' confirms. On Load, InitForm disables OK, then LoadSettingsValues copies the settings into the
' controls with the loading flag raised, so the change handlers do not mark the form dirty. Each
' later edit goes through SetSettingsAsDirty, which revalidates and turns OK on or off. OK copies
' the control values back through GetSettingValues, saves them, and closes with DialogResult.OK.
' IsRestartNecessary tells the caller whether the download method changed. An empty path field
' shows placeholder text in gray italics, and that text is stored back as an empty string.
Imports System.IO
Imports System.Windows.Forms

Public Class FrmPreference

    Private Const TRANSLATE_CONTEXT As String = "Preference"
    ''' <summary>
    ''' Lets TranslateUI run only once unless a refresh is requested.
    ''' </summary>
    Private mblnIsTranslated As Boolean = False
    ''' <summary>
    ''' While True, SetSettingsAsDirty ignores control change events. It is raised for the whole of
    ''' LoadSettingsValues and around each placeholder write in ValidateValues.
    ''' </summary>
    Private mblnIsSettingsLoading As Boolean = False
    ''' <summary>
    ''' Holds the result of the last validation after a user edit, and is kept equal to
    ''' btnOK.Enabled.
    ''' </summary>
    Private mblnIsSettingsDirty As Boolean = False
    Friend Property ShowPredefined As Boolean = False
    ''' <summary>
    ''' Set by GetSettingValues when the chosen download method differs from the stored one, for the
    ''' caller to read after the dialog closes.
    ''' </summary>
    Friend Property IsRestartNecessary As Boolean = False


    '=============
    ' Constructors, Initialization, Close...
    '=============
    ' Constructors
    Friend Sub New()
        ' InitializeComponent has to run first because TranslateUI and SetControlTabIndex both use
        ' the designer-created controls.
        Try
            ' Ce moment-ci, ca ne sert a rien car divers UI control ne sont pas initialisé
            ' donc... traduction pas complete !
            InitializeComponent()
            TranslateUI()
            SetControlTabIndex()
        Catch ex As Exception
            Call ErrHnd(Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Gives the controls consecutive tab indexes in keyboard order. The counter is incremented
    ''' before each assignment, so txtExportFolderPath gets 1 and btnCancel gets 19. A control
    ''' inserted in the sequence shifts every later index automatically. It runs from the
    ''' constructor and again from InitForm, and the second call assigns the same values.
    ''' </summary>
    Private Sub SetControlTabIndex()

        Try
            Dim intTabIndex As Integer = 0

            intTabIndex += 1
            txtExportFolderPath.TabIndex = intTabIndex

            intTabIndex += 1
            BtnBrowse_ExportFolderPath.TabIndex = intTabIndex

            intTabIndex += 1
            TxtImportFolderPath.TabIndex = intTabIndex

            intTabIndex += 1
            btnBrowse_ImportFolderPath.TabIndex = intTabIndex

            intTabIndex += 1
            TxtUploadFolderPath.TabIndex = intTabIndex

            intTabIndex += 1
            BtnBrowse_UploadFolderPath.TabIndex = intTabIndex

            intTabIndex += 1
            chkDiscoverAfterConnected.TabIndex = intTabIndex

            intTabIndex += 1
            RabMulticastDownload.TabIndex = intTabIndex

            intTabIndex += 1
            RabLegacyDownload.TabIndex = intTabIndex

            intTabIndex += 1
            CmbIncludeFirmware.TabIndex = intTabIndex

            intTabIndex += 1
            ChkNeverMulticast.TabIndex = intTabIndex

            intTabIndex += 1
            nudMaxNumbParallelDownload.TabIndex = intTabIndex

            intTabIndex += 1
            chkActivateAfterTransferShow.TabIndex = intTabIndex

            intTabIndex += 1
            chkActivateAfterTransferDefault.TabIndex = intTabIndex

            intTabIndex += 1
            chkEnableLogicWhenActivatedShow.TabIndex = intTabIndex

            intTabIndex += 1
            chkEnableLogicWhenActivatedDefault.TabIndex = intTabIndex

            intTabIndex += 1
            ChkDeleteTmpCafFiles.TabIndex = intTabIndex

            intTabIndex += 1
            btnOK.TabIndex = intTabIndex
            intTabIndex += 1
            btnCancel.TabIndex = intTabIndex
        Catch ex As Exception
            Call ErrHnd(Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try

    End Sub
    ' Form initialization

    Private Sub InitForm()
        ' Runs on Load before the settings are loaded. The tab buttons are hidden because the
        ' download radio buttons choose the page through SelectTab. OK starts disabled, so nothing
        ' can be saved until a user edit passes validation.
        Try
            'TabControl initialization
            NtabDownloadMethod.HideTabButton = True

            'OK Button initialization
            btnOK.Enabled = False

            'Set Control' Tab index
            SetControlTabIndex()
        Catch ex As Exception
            Call ErrHnd(Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub

    '=============
    ' Functions
    '=============

    Private Function LoadSettingsValues() As Integer
        ' Returns 0 on success and -999 after an exception. -99 is never returned, because both
        ' paths overwrite it.
        Dim intResult As Integer = -99
        Try

            ' Raised so that setting Text, Checked, Value and SelectedIndex below does not mark
            ' the form dirty or enable OK.
            mblnIsSettingsLoading = True

            ' If the settings object is Nothing, the controls keep their designer values, but
            ' ValidateValues still runs to fill the placeholders.
            If pInitSettings IsNot Nothing Then

                'Files and Path panel

                With pInitSettings
                    txtExportFolderPath.Text = .ExportFolderPath
                    TxtImportFolderPath.Text = .ImportFolderPath
                    TxtUploadFolderPath.Text = .UploadFolderPath
                    chkDiscoverAfterConnected.Checked = .DiscoverAfterConnected

                    'Validate Number of parallel downloads
                    If .MaxNumbParallelDownload <= 1 Or .MaxNumbParallelDownload > 32 Then
                        ' A stored count of 1 or less, or above 32, is replaced by 2 and saved
                        ' right away, before the control shows it. For example, 0 or 40 both
                        ' become 2. The return value of Save is not checked here.
                        .MaxNumbParallelDownload = 2
                        pInitSettings.Save("")
                    End If

                    ' NumericUpDown.Value throws if the number is outside the control's Minimum
                    ' and Maximum. The catch would then skip loading every control below.
                    nudMaxNumbParallelDownload.Value = CInt(.MaxNumbParallelDownload)
                    RabMulticastDownload.Checked = .EnableMulticastDownload
                    ' The two radio buttons are always set opposite to each other, and each change
                    ' fires SelectTab to show the matching page.
                    RabLegacyDownload.Checked = Not .EnableMulticastDownload
                    ' The stored IncludeFirmware number is used directly as the combo box index.
                    CmbIncludeFirmware.SelectedIndex = .IncludeFirmware
                    ' Only a stored TransferPreference of 0 checks the box. On save the box writes
                    ' back 0 or 2, so a stored 1 becomes 2 after OK if the box is left unchecked.
                    ChkNeverMulticast.Checked = .TransferPreference = 0

                    'Column Selection panel
                    chkActivateAfterTransferShow.Checked = .ActivateAfterTransferColumnShow
                    chkActivateAfterTransferDefault.Checked = .ActivateAfterTransferColumnDefault

                    chkEnableLogicWhenActivatedShow.Checked = .EnableLogicWhenActivatedColumnShow
                    chkEnableLogicWhenActivatedDefault.Checked = .EnableLogicWhenActivatedColumnDefault

                    'Advanced

                    ChkDeleteTmpCafFiles.Checked = .DeleteTmpCafFiles

                    'Validate Max Number Of Attempts
                    If .MaxNumberOfAttempts < 1 Or .MaxNumberOfAttempts > 10 Then
                        ' A count below 1 or above 10 is replaced by 3 and saved at once. For
                        ' example, 0 or 11 both become 3.
                        .MaxNumberOfAttempts = 3
                        pInitSettings.Save("")
                    End If

                    NudMaxNumberOfAttempts.Value = CInt(.MaxNumberOfAttempts)

                End With
            End If

            ' Lowered before ValidateValues, which manages the flag itself around its placeholder
            ' writes. The catch also lowers it, so a failed load does not leave later edits
            ' ignored.
            mblnIsSettingsLoading = False
            ' The validation result is ignored here, so OK stays disabled as set by InitForm.
            ValidateValues()
            intResult = 0
        Catch ex As Exception
            mblnIsSettingsLoading = False
            intResult = -999
            Call ErrHnd(Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
        Return intResult
    End Function

    ''' <summary>
    ''' Copies the control values into the settings object without saving it; BtnOK_Click saves
    ''' afterwards. Returns 0 on success or -999 after an exception.
    ''' </summary>
    Private Function GetSettingValues() As Integer
        Dim intResult As Integer = -99
        Try

            If pInitSettings IsNot Nothing Then
                ' A path box that still shows its placeholder is stored as an empty string. A path
                ' typed to match the placeholder exactly is also stored as empty.
                With pInitSettings

                    ' Files and Path Panel
                    .ExportFolderPath = If(txtExportFolderPath.Text = pGlobalInfo.BlankExportPath, "", txtExportFolderPath.Text)
                    .ImportFolderPath = If(TxtImportFolderPath.Text = pGlobalInfo.BlankImportPath, "", TxtImportFolderPath.Text)
                    .UploadFolderPath = If(TxtUploadFolderPath.Text = pGlobalInfo.BlankUploadPath, "", TxtUploadFolderPath.Text)
                    .DiscoverAfterConnected = chkDiscoverAfterConnected.Checked

                    ' Has to be computed before the next line overwrites the stored value. For
                    ' example, stored True with Legacy selected gives True.
                    Me.IsRestartNecessary = Not (.EnableMulticastDownload = RabMulticastDownload.Checked)
                    .EnableMulticastDownload = RabMulticastDownload.Checked
                    .IncludeFirmware = CmbIncludeFirmware.SelectedIndex
                    .TransferPreference = If(ChkNeverMulticast.Checked, 0, 2)

                    .MaxNumbParallelDownload = GetUSht(nudMaxNumbParallelDownload.Value, 0US, 0US)

                    'Column Selection Panel
                    .ActivateAfterTransferColumnShow = chkActivateAfterTransferShow.Checked
                    .ActivateAfterTransferColumnDefault = chkActivateAfterTransferDefault.Checked

                    .EnableLogicWhenActivatedColumnShow = chkEnableLogicWhenActivatedShow.Checked
                    .EnableLogicWhenActivatedColumnDefault = chkEnableLogicWhenActivatedDefault.Checked

                    'Advanced Panel
                    .DeleteTmpCafFiles = ChkDeleteTmpCafFiles.Checked

                    .MaxNumberOfAttempts = GetUSht(NudMaxNumberOfAttempts.Value, 0US, 0US)

                End With
            End If

            intResult = 0
        Catch ex As Exception
            intResult = -999
            Call ErrHnd(Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
        Return intResult
    End Function

    ''' <summary>
    ''' Called by the change handlers and ignored while loading. Otherwise it revalidates and sets
    ''' both the dirty flag and OK from the result. An invalid edit therefore disables OK even after
    ''' earlier valid edits.
    ''' </summary>
    Private Sub SetSettingsAsDirty()

        Try
            If Not mblnIsSettingsLoading Then

                If ValidateValues() Then
                    mblnIsSettingsDirty = True
                Else
                    mblnIsSettingsDirty = False
                End If
                Call EnableSaveButton(mblnIsSettingsDirty)
            End If
        Catch ex As Exception
            Call ErrHnd(Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try

    End Sub

    Private Sub EnableSaveButton(ByVal Action As Boolean)
        Try
            btnOK.Enabled = Action
        Catch ex As Exception
            Call ErrHnd(Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' For each of the three path boxes, fills an empty box with its placeholder. A box showing the
    ''' placeholder is styled gray italic, and a real path is styled in window text, regular.
    ''' Returns True when the error count is zero and False after an exception.
    ''' </summary>
    Private Function ValidateValues() As Boolean
        ValidateValues = False
        Try
            Dim intErrCount As Integer = 0 'Make sure there is no error

            If String.IsNullOrEmpty(txtExportFolderPath.Text) Then
                ' Setting Text raises TextChanged, which reaches SetSettingsAsDirty. Raising the
                ' flag makes that call do nothing, so ValidateValues is not re-entered from inside
                ' itself.
                mblnIsSettingsLoading = True
                txtExportFolderPath.Text = pGlobalInfo.BlankExportPath
                mblnIsSettingsLoading = False
            End If
            ' The exact text match is also how a box the user has just cleared ends up styled as a
            ' placeholder. Changing the font or color does not raise TextChanged.
            If txtExportFolderPath.Text = pGlobalInfo.BlankExportPath Then
                txtExportFolderPath.ForeColor = Color.Gray
                txtExportFolderPath.Font = New Font(txtExportFolderPath.Font.Name, txtExportFolderPath.Font.Size, FontStyle.Italic)
            Else
                txtExportFolderPath.ForeColor = SystemColors.WindowText
                txtExportFolderPath.Font = New Font(txtExportFolderPath.Font.Name, txtExportFolderPath.Font.Size, FontStyle.Regular)
            End If

            If String.IsNullOrEmpty(TxtImportFolderPath.Text) Then
                mblnIsSettingsLoading = True
                TxtImportFolderPath.Text = pGlobalInfo.BlankImportPath
                mblnIsSettingsLoading = False
            End If
            If TxtImportFolderPath.Text = pGlobalInfo.BlankImportPath Then
                TxtImportFolderPath.ForeColor = Color.Gray
                TxtImportFolderPath.Font = New Font(TxtImportFolderPath.Font.Name, TxtImportFolderPath.Font.Size, FontStyle.Italic)
            Else
                TxtImportFolderPath.ForeColor = SystemColors.WindowText
                TxtImportFolderPath.Font = New Font(TxtImportFolderPath.Font.Name, TxtImportFolderPath.Font.Size, FontStyle.Regular)
            End If

            If String.IsNullOrEmpty(TxtUploadFolderPath.Text) Then
                mblnIsSettingsLoading = True
                TxtUploadFolderPath.Text = pGlobalInfo.BlankUploadPath
                mblnIsSettingsLoading = False
            End If
            If TxtUploadFolderPath.Text = pGlobalInfo.BlankUploadPath Then
                TxtUploadFolderPath.ForeColor = Color.Gray
                TxtUploadFolderPath.Font = New Font(TxtUploadFolderPath.Font.Name, TxtUploadFolderPath.Font.Size, FontStyle.Italic)
            Else
                TxtUploadFolderPath.ForeColor = SystemColors.WindowText
                TxtUploadFolderPath.Font = New Font(TxtUploadFolderPath.Font.Name, TxtUploadFolderPath.Font.Size, FontStyle.Regular)
            End If

            If intErrCount = 0 Then
                ValidateValues = True
            End If

        Catch ex As Exception
            ValidateValues = False
            Call ErrHnd(Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Function

    ''' <summary>
    ''' Opens the shared folder dialog at the box's current folder when that folder exists.
    ''' Placeholder text fails Directory.Exists, so the dialog then starts with no selection.
    ''' </summary>
    Private Sub BrowseFolderPath(ByRef txt As TextBox)
        Try
            Dim strInitialPath As String = txt.Text
            With Me.FolderBrowserDialog
                If Directory.Exists(strInitialPath) Then
                    .SelectedPath = strInitialPath
                Else
                    .SelectedPath = ""
                End If
                If .ShowDialog = DialogResult.OK Then
                    strInitialPath = .SelectedPath
                    If Not String.IsNullOrEmpty(strInitialPath) Then
                        ' The box is written only when the user confirms a non-empty folder that
                        ' differs from the current text. Re-picking the same folder therefore
                        ' raises no TextChanged and does not mark the form dirty.
                        If Not txt.Text = strInitialPath Then
                            txt.Text = strInitialPath
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            Call ErrHnd(Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the page that matches the checked radio button. The two checks are independent, so if
    ''' neither button is checked the current page stays. A switch fires CheckedChanged on both
    ''' buttons, and both calls end on the same page.
    ''' </summary>
    Private Sub SelectTab()
        Try
            If RabMulticastDownload.Checked Then
                NtabDownloadMethod.SelectedTab = TpgMuticastDownload
            End If
            If RabLegacyDownload.Checked Then
                NtabDownloadMethod.SelectedTab = TpgLegacyDownload
            End If
        Catch ex As Exception
            Call ErrHnd(Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub


    '=============
    ' Subroutines
    '=============

    Friend Sub TranslateUI(Optional Refresh As Boolean = False)
        ' Only sets the flag. Passing Refresh clears the flag first, so the body runs again.
        Try
            If Refresh Then mblnIsTranslated = False

            If mblnIsTranslated Then Exit Sub

            mblnIsTranslated = True

        Catch ex As Exception
            Call ErrHnd(Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub

    '=============
    ' Events Handlers
    '=============
    Private Sub FrmPreference_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The order matters: InitForm disables OK before LoadSettingsValues fills the controls
        ' with change tracking suppressed, so the form opens with OK disabled.
        Try
            InitForm()
            LoadSettingsValues()

        Catch ex As Exception
            Call ErrHnd(Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub

    ' Buttons on the form
    Private Sub BtnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' The result of GetSettingValues is not checked.
        Try

            ' Get the values in the form and save them in the pInitSettings object
            GetSettingValues()

            ' A nonzero result from Save shows a warning, but the dialog still closes with OK, so
            ' the caller reloads the settings either way.
            If pInitSettings.Save("") <> 0 Then
                MsgBox("An unexpected error occurred while the program was saving the application settings to the related xml file !", vbExclamation + vbOKOnly, "Saving application settings.")
            End If

            ' Change the dialog result to flag the program that they have to reload the pInitSettings object
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            Call ErrHnd(Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub

    ' Controls on the form
    Private Sub Tabpage_Calculation_ManuallyChanged(sender As Object, e As EventArgs)
        ' Routes to SetSettingsAsDirty in the same way as the shared handler below.
        Try
            Call SetSettingsAsDirty()
        Catch ex As Exception
            Call ErrHnd(Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Shared dirty-tracking handler for the editable controls. The parallel-download box is wired
    ''' to both TextChanged and ValueChanged, so typed digits count before the value is committed.
    ''' Only the multicast radio button is listed, which is enough, because switching the pair also
    ''' changes that button.
    ''' </summary>
    Private Sub Tabpage_FilePath_ManuallyChanged(sender As Object, e As EventArgs) _
        Handles txtExportFolderPath.TextChanged, TxtImportFolderPath.TextChanged, chkDiscoverAfterConnected.CheckedChanged, nudMaxNumbParallelDownload.TextChanged,
                                        nudMaxNumbParallelDownload.ValueChanged, chkActivateAfterTransferShow.CheckedChanged,
                                        chkEnableLogicWhenActivatedShow.CheckedChanged, chkEnableLogicWhenActivatedDefault.CheckedChanged, chkActivateAfterTransferDefault.CheckedChanged,
                                        ChkDeleteTmpCafFiles.CheckedChanged, RabMulticastDownload.CheckedChanged, TxtUploadFolderPath.TextChanged, CmbIncludeFirmware.SelectedIndexChanged,
                                        NudMaxNumberOfAttempts.TextChanged, ChkNeverMulticast.CheckedChanged
        Try
            Call SetSettingsAsDirty()
        Catch ex As Exception
            Call ErrHnd(Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Each browse button passes its own path box, so the chosen folder lands in the matching
    ''' field.
    ''' </summary>
    Private Sub BtnExportFolderPath_Click(sender As Object, e As EventArgs) Handles BtnBrowse_ExportFolderPath.Click

        Call BrowseFolderPath(txtExportFolderPath)

    End Sub

    Private Sub BtnImportFolderPath_Click(sender As Object, e As EventArgs) Handles btnBrowse_ImportFolderPath.Click

        Call BrowseFolderPath(TxtImportFolderPath)

    End Sub

    Private Sub BtnBrowse_UploadFolderPath_Click(sender As Object, e As EventArgs) Handles BtnBrowse_UploadFolderPath.Click

        Call BrowseFolderPath(TxtUploadFolderPath)

    End Sub

    ''' <summary>
    ''' Both radio buttons call SelectTab.
    ''' </summary>
    Private Sub RabMulticastDownload_CheckedChanged(sender As Object, e As EventArgs) Handles RabMulticastDownload.CheckedChanged
        Call SelectTab()
    End Sub
    Private Sub RabLegacyDownload_CheckedChanged(sender As Object, e As EventArgs) Handles RabLegacyDownload.CheckedChanged
        Call SelectTab()
    End Sub

End Class
