' Validates the rows of the device grid, builds the grid's extra columns for a custom view, and
' switches which grid cells and toolbar controls can be edited. IsValidDeviceListData checks each
' selected row against the current tool mode and bus type. It marks bad cells and writes a summary
' into each row's ErrorText. LoadCustomViewColumn adds a DataTable column and a matching grid
' column for each view column row, then rebinds the grid. It fills p_dtViewColumn, which
' IsValidDeviceListData later reads for the custom checks. EnableAllEditControl toggles the
' toolbar and hands the opposite flag to ReadOnlyMainDataGridView, so enabling the controls makes
' the grid editable.
Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports SolreTra.APLT.ClsBlueprints
Imports SolreTra.Garvevex.BasicServices
Imports Garvevex.FCAccess
Imports SolreTra.Tools.Useful
Imports SharedUtils = SolreTra.Tools.Garvevex.MsPackaging.SharedUtils

Partial Public Class FrmDeviceList
    Inherits Form

#Region "Input Control"
    ''' <summary>
    ''' Returns True only when every selected row passes every check that applies, and marks the
    ''' failing cells and rows along the way. validateBasicColumns turns on the fixed checks:
    ''' instance number, CAF file, computer name, system name and device name. validateCustomColumns
    ''' turns on the checks of the active view's extra columns. Unselected rows have all their marks
    ''' cleared. Each check stores its code in iRes, and any nonzero code drops the overall result
    ''' to False.
    ''' </summary>
    Friend Function IsValidDeviceListData(ByVal validateBasicColumns As Boolean, ByVal validateCustomColumns As Boolean) As Boolean

        Try
            'INIZIALIZE
            Dim iRes As Integer = 0
            Dim bIsSelected As Boolean = False
            Dim strErrorText As String = String.Empty

            ' The button is re-enabled both after the normal run and in the Catch, so an exception
            ' cannot leave it disabled.
            btnValidate.Enabled = False

            If Not Me.dgvMain Is Nothing Then
                ' Validation hides the download status and attempt columns before it marks any
                ' errors.
                Call ShowDownloadStatusColumn(False)
                ' Starts as True. No step inside the loop ever sets it back to True, so one
                ' failing cell in any row makes the whole result False.
                IsValidDeviceListData = True

                If dgvMain.Rows.Count > 0 Then
                    'test alla griglia e controllo che tutti i coampi della riga siano compilati
                    For Each dgvrTemp As DataGridViewRow In dgvMain.Rows
                        'INITIALIZE
                        iRes = 0
                        ' Resets the per-row error text, so each row's summary holds only its own
                        ' failures.
                        strErrorText = String.Empty
                        'SELECTED
                        bIsSelected = ModUtility.GetBln(dgvrTemp.Cells(Me.dgvMain_Selected.Name).Value, False, False)

                        ' Cells are looked up by the Name of each designer column, so the lookups
                        ' keep working if the columns are reordered.
                        Dim dgvcInstanceNumber As DataGridViewCell = dgvrTemp.Cells(Me.dgvMain_InstanceNumber.Name)
                        Dim dgvcCAFFilename As DataGridViewCell = dgvrTemp.Cells(Me.dgvMain_CAFfilename.Name)
                        Dim dgvcComputerName As DataGridViewCell = dgvrTemp.Cells(Me.dgvMain_ComputerName.Name)
                        Dim dgvcSystemName As DataGridViewCell = dgvrTemp.Cells(Me.dgvMain_SystemName.Name)
                        Dim dgvcDeviceName As DataGridViewCell = dgvrTemp.Cells(Me.dgvMain_DeviceName.Name)

                        'VALIDATE DEVICE ROW IF SELECTED
                        If bIsSelected = True Then
                            'VALIDATE BASIC COLUMNS
                            If validateBasicColumns = True Then

                                'INSTANCE NUMBER
                                iRes = ModUtility.ValidateBlankDGVCell(dgvcInstanceNumber)
                                If iRes = 0 Then
                                    ' The range is inclusive, from 0 to 4194303: 4194303 passes
                                    ' and 4194304 fails.
                                    iRes = ModUtility.ValidateNumericDGVCell(dgvcInstanceNumber, GetType(UInt64).Name, 0UL, 4194303UL)

                                    If iRes = 0 Then
                                        Dim uliNewInstanceNumber As UInt64 = UInt64.Parse(dgvcInstanceNumber.Value.ToString)
                                        ' The count includes the current row itself, so a value
                                        ' above 1 means another selected row uses the same number.
                                        ' For example, two selected rows that both hold 12 give a
                                        ' count of 2, and each row gets the -1104 error.
                                        ' Unselected rows are not counted.
                                        Dim iCountInstanceNumber As Integer = Me.Utils_DS.DeviceList.Select("InstanceNumber =" & uliNewInstanceNumber.ToString & " AND Selected = True").Count
                                        If iCountInstanceNumber > 1 Then
                                            ModUtility.SetDatagridViewCellWError(dgvcInstanceNumber, "The value of this cell must be unique!")
                                            strErrorText = "Instance Number: must be unique!"
                                            iRes = -1104
                                        Else
                                            ModUtility.ClearDatagridViewCellWError(dgvcInstanceNumber)
                                        End If
                                    End If
                                ElseIf iRes = -1101 Then
                                    strErrorText = "Instance Number: cannot be blank!"
                                End If

                                If iRes <> 0 Then IsValidDeviceListData = False

                                'CAF
                                If p_ToolMode = EnuToolMode.TransferToDevice Or p_ToolMode = EnuToolMode.TransferToComputer Then
                                    iRes = ModUtility.ValidateBlankDGVCell(dgvcCAFFilename)
                                    If iRes = 0 Then
                                        If p_ToolMode = EnuToolMode.TransferToDevice Then
                                            Dim strCAFPath As String = dgvcCAFFilename.Value.ToString
                                            ' Reads the model stored in the CAF file and compares
                                            ' it with the row's ModelName. Identical strings pass
                                            ' at once, and different strings pass only if
                                            ' ModCAF.CheckModelsCompatibility accepts the pair.
                                            Dim strCAFModel As String = ModCAF.GetCAFPropertyValue(strCAFPath, "8-1", 70)
                                            Dim strControllerModel As String = ModUtility.GetStr(dgvrTemp.Cells(Me.dgvMain_ModelName.Name).Value, "", "")
                                            If strCAFModel <> strControllerModel Then
                                                If Not ModCAF.CheckModelsCompatibility(strControllerModel, strCAFModel) Then
                                                    ModUtility.SetDatagridViewCellWError(dgvcCAFFilename, "The CAF file is not compatible with the Controller Model!")
                                                    ' The cell is made editable so the user can pick
                                                    ' another file for the marked row.
                                                    dgvcCAFFilename.ReadOnly = False
                                                    ' Messages are joined with ", ", so a row failing
                                                    ' two checks shows "A, B" in its row header.
                                                    If strErrorText.Length > 0 Then strErrorText &= ", "
                                                    strErrorText &= "The CAF file is not compatible with the Controller Model!"
                                                    iRes = -1105
                                                Else
                                                    ModUtility.ClearDatagridViewCellWError(dgvcCAFFilename)
                                                End If
                                            Else
                                                ModUtility.ClearDatagridViewCellWError(dgvcCAFFilename)
                                            End If
                                        Else

                                            If Not ModUtility.IsValidFileNameOrPath(dgvcCAFFilename.Value.ToString()) Then
                                                ModUtility.SetDatagridViewCellWError(dgvcCAFFilename, "The CAF file contains invalid characters!")
                                                dgvcCAFFilename.ReadOnly = False
                                                If strErrorText.Length > 0 Then strErrorText &= ", "
                                                strErrorText &= "The CAF file contains invalid characters!"
                                                iRes = -1115
                                            Else
                                                ModUtility.ClearDatagridViewCellWError(dgvcCAFFilename)
                                            End If

                                        End If
                                    ElseIf iRes = -1101 Then
                                        If strErrorText.Length > 0 Then strErrorText &= ", "
                                        strErrorText &= "Resource file: cannot be blank!"
                                    End If
                                    If iRes <> 0 Then IsValidDeviceListData = False
                                End If

                                'COMPUTER CHECK ONLY FOR BACNET
                                If p_ToolMode = EnuToolMode.TransferToDevice AndAlso p_ComunicationBusType = EnuComunicationBusType.BACnet_IP Then

                                    iRes = ModUtility.ValidateBlankDGVCell(dgvcComputerName)
                                    If iRes = 0 Then
                                        Dim strComputerName As String = dgvcComputerName.Value.ToString()
                                        ' A name of 63 characters passes and one of 64 fails.
                                        If strComputerName.Length > 63 Then
                                            ModUtility.SetDatagridViewCellWError(dgvcComputerName, "The value of this cell cannot be longer than 63 chars!")
                                            If strErrorText.Length > 0 Then strErrorText &= ", "
                                            strErrorText &= "Computer name: cannot be longer than 63 chars!"
                                            ' These failures set the flag directly because iRes is
                                            ' still 0 here. The iRes test after this block only
                                            ' catches the blank case.
                                            IsValidDeviceListData = False
                                        Else

                                            If ModUtility.ContainSpecialCharacter(strComputerName) Then
                                                ModUtility.SetDatagridViewCellWError(dgvcComputerName, "The value of this cell cannot include special chars (e.g. !,#,$ etc.)!")
                                                If strErrorText.Length > 0 Then strErrorText &= ", "
                                                strErrorText &= "Computer name: cannot include special chars (e.g. !,#,$ etc.)!"
                                                IsValidDeviceListData = False
                                            Else
                                                ' Unlike the instance number check, this count
                                                ' covers every row in DeviceList, selected or not.
                                                Dim iCountComputerName As Integer = Me.Utils_DS.DeviceList.Select("ComputerName ='" + strComputerName + "'").Count
                                                If iCountComputerName > 1 Then
                                                    ModUtility.SetDatagridViewCellWError(dgvcComputerName, "The value of this cell must be unique!")
                                                    If strErrorText.Length > 0 Then strErrorText &= ", "
                                                    strErrorText &= "Computer name: must be unique!"
                                                    IsValidDeviceListData = False
                                                Else
                                                    ModUtility.ClearDatagridViewCellWError(dgvcComputerName)
                                                End If
                                            End If
                                        End If
                                    ElseIf iRes = -1101 Then
                                        If strErrorText.Length > 0 Then strErrorText &= ", "
                                        strErrorText &= "Computer name: cannot be blank!"
                                    End If
                                    If iRes <> 0 Then IsValidDeviceListData = False

                                End If

                                'SYSTEM NAME
                                If p_ToolMode = EnuToolMode.TransferToDevice Then
                                    iRes = ModUtility.ValidateBlankDGVCell(dgvcSystemName)
                                    If iRes = -1101 Then
                                        If strErrorText.Length > 0 Then strErrorText &= ", "
                                        strErrorText &= "System name: cannot be blank!"
                                    End If
                                    If iRes <> 0 Then IsValidDeviceListData = False
                                End If

                                'DEVICE NAME
                                iRes = ModUtility.ValidateBlankDGVCell(dgvcDeviceName)
                                If iRes = -1101 Then
                                    If strErrorText.Length > 0 Then strErrorText &= ", "
                                    strErrorText &= "Device name: cannot be blank!"
                                End If
                                If iRes <> 0 Then IsValidDeviceListData = False
                            End If

                            'CUSTOM VIEW
                            If p_DeviceViewType > 0 And validateCustomColumns Then
                                If p_dtViewColumn IsNot Nothing Then
                                    If p_dtViewColumn.Rows.Count > 0 Then

                                        Dim strColDGVName As String = String.Empty
                                        For Each p_drViewColumn In p_dtViewColumn.Rows
                                            'GET COLUMN DGV NAME
                                            strColDGVName = ModUtility.GetDGVViewColumnName(p_drViewColumn)

                                            ' A view column whose grid name comes back empty is
                                            ' skipped.
                                            If Not String.IsNullOrEmpty(strColDGVName) Then
                                                'GET CELL VIEW COLUMN
                                                Dim dgvcColView As DataGridViewCell = dgvrTemp.Cells(strColDGVName)
                                                If Not dgvcColView Is Nothing Then
                                                    iRes = 0

                                                    If iRes = 0 Then
                                                        ' Values are trimmed before the check, so a cell
                                                        ' holding only spaces counts as empty. Empty cells
                                                        ' are accepted and have their mark cleared.
                                                        Dim strCellValue As String = dgvcColView.Value.ToString.Trim
                                                        If Not String.IsNullOrEmpty(strCellValue) Then

                                                            ' STRING always passes. The numeric types are
                                                            ' range-checked against the view column's
                                                            ' LowLimitValue and HighLimitValue. A data type not
                                                            ' listed here, such as BOOLEAN or STRUCT, leaves
                                                            ' iRes at 0 and passes.
                                                            Select Case p_drViewColumn.DataType.ToUpper
                                                                Case "STRING"
                                                                    'TEXT
                                                                    iRes = 0
                                                                Case "FLOAT"
                                                                    'NUMERIC DECIMAL
                                                                    iRes = ModUtility.ValidateNumericDGVCell(dgvcColView, GetType(Double).Name, p_drViewColumn.LowLimitValue, p_drViewColumn.HighLimitValue)
                                                                Case "UNSIGNEDBYTE"
                                                                    'NUMERIC BYTE
                                                                    iRes = ModUtility.ValidateNumericDGVCell(dgvcColView, GetType(Byte).Name, p_drViewColumn.LowLimitValue, p_drViewColumn.HighLimitValue)

                                                                Case "UNSIGNEDLONG"
                                                                    'NUMERIC ULONG
                                                                    iRes = ModUtility.ValidateNumericDGVCell(dgvcColView, GetType(UInt64).Name, p_drViewColumn.LowLimitValue, p_drViewColumn.HighLimitValue)

                                                                Case "UNSIGNEDSHORT"
                                                                    'NUMERIC 
                                                                    iRes = ModUtility.ValidateNumericDGVCell(dgvcColView, GetType(UInt16).Name, p_drViewColumn.LowLimitValue, p_drViewColumn.HighLimitValue)
                                                                Case "ENUM"
                                                                    'ENUM
                                                                    iRes = ModUtility.ValidateEnumDGVCell(dgvcColView, dgvMain)
                                                            End Select

                                                            ' Failures are reported by the view column's
                                                            ' DisplayLabel, for example "Setpoint: invalid
                                                            ' value!".
                                                            If iRes <> 0 Then
                                                                If strErrorText.Length > 0 Then strErrorText &= ", "
                                                                strErrorText &= p_drViewColumn.DisplayLabel & ": invalid value!"
                                                            End If

                                                        Else
                                                            ModUtility.ClearDatagridViewCellWError(dgvcColView)
                                                        End If
                                                    End If

                                                    If iRes <> 0 Then IsValidDeviceListData = False
                                                End If
                                            End If
                                        Next

                                    End If
                                End If

                            End If

                            'CLEAR DISABLE CELLS
                        Else
                            ' Unselected rows are not validated. All their cell marks and their
                            ' row error text are cleared, so old errors do not stay on rows the
                            ' user has since deselected.
                            strErrorText = String.Empty

                            dgvrTemp.ErrorText = strErrorText

                            ModUtility.ClearDatagridViewCellWError(dgvcInstanceNumber)
                            ModUtility.ClearDatagridViewCellWError(dgvcCAFFilename)
                            ModUtility.ClearDatagridViewCellWError(dgvcComputerName)
                            ModUtility.ClearDatagridViewCellWError(dgvcSystemName)
                            ModUtility.ClearDatagridViewCellWError(dgvcDeviceName)

                            If p_DeviceViewType > 0 Then
                                If p_dtViewColumn IsNot Nothing Then
                                    If p_dtViewColumn.Rows.Count > 0 Then
                                        Dim strColDGVName As String = String.Empty

                                        For Each p_drViewColumn In p_dtViewColumn.Rows
                                            'GET COLUMN DGV NAME
                                            strColDGVName = ModUtility.GetDGVViewColumnName(p_drViewColumn)

                                            If Not String.IsNullOrEmpty(strColDGVName) Then
                                                Dim dgvcColView As DataGridViewCell = dgvrTemp.Cells(strColDGVName)

                                                ModUtility.ClearDatagridViewCellWError(dgvcColView)
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        End If

                        ' Written for every row; an empty string removes the row's previous error
                        ' icon.
                        dgvrTemp.ErrorText = strErrorText
                    Next
                Else
                    IsValidDeviceListData = True
                End If
            End If

            btnValidate.Enabled = True

            ' The wider row header leaves room for the error icon, and the top-left header cell
            ' shows a grid-wide hint while any error remains.
            If IsValidDeviceListData Then
                dgvMain.RowHeadersWidth = 25
                dgvMain.TopLeftHeaderCell.ErrorText = ""
            Else
                dgvMain.RowHeadersWidth = 50
                dgvMain.TopLeftHeaderCell.ErrorText = "Please check the error(s) marked within the grid."
            End If

        Catch ex As Exception
            btnValidate.Enabled = True
            ' Any exception, including one from reading a cell value, ends the method with False.
            IsValidDeviceListData = False
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Function

    ''' <summary>
    ''' Counts the selected rows with TransferType 0 and those with TransferType 1. The selection is
    ''' consistent unless both kinds are present. For example, 3 and 0 gives True, 1 and 1 gives
    ''' False, and no selected rows at all gives True. An exception gives False.
    ''' </summary>
    Friend Function IsConsistentTransferType() As Boolean

        Try
            'INITIALIZE
            IsConsistentTransferType = False

            Dim ILOT As Integer = Me.Utils_DS.DeviceList.Select("TransferType = 0 AND Selected = True").Count
            Dim DLOT As Integer = Me.Utils_DS.DeviceList.Select("TransferType = 1 AND Selected = True").Count

            If ILOT > 0 Or DLOT > 0 Then
                If ILOT > 0 And DLOT > 0 Then
                    IsConsistentTransferType = False
                Else
                    IsConsistentTransferType = True
                End If
            Else
                IsConsistentTransferType = True
            End If

        Catch ex As Exception
            IsConsistentTransferType = False
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Function

    ''' <summary>
    ''' Refreshes each device row whose InstanceNumber is above 0 by loading it into
    ''' pobjControllerInfo and starting bgwGetControllerInfo. The caller is held until each row's
    ''' work is done, so the rows are handled one at a time.
    ''' </summary>
    Friend Sub UpdateListFromControllerInfo()

        Try
            'CARICAMENTO RECORD CONTROLLER PRECEDENTI
            If Me.Utils_DS.DeviceList.Rows.Count > 0 Then
                For Each drDevice As Utils_DS.DeviceListRow In Me.Utils_DS.DeviceList.Rows
                    If drDevice.InstanceNumber > 0 Then
                        ' _idle is set before the worker starts. The While loop below then checks
                        ' it once a second, so the loop only ends when _idle is set back to False.
                        _idle = True
                        ' Turns off m_ShowDeviceInfo before each row is sent to the worker.
                        m_ShowDeviceInfo = False
                        pobjControllerInfo.UpdateFromDatarow(drDevice)
                        Me.bgwGetControllerInfo.RunWorkerAsync()
                        While (_idle)
                            Thread.Sleep(1000)
                        End While
                    End If

                Next
            End If


        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

#End Region

#Region "APLT View Column"
    ''' <summary>
    ''' Fills the view combo from the active views in tView, sorted by ID and then SortOrder. The
    ''' combo is filled only when it is empty or when reload is True, and it then selects the
    ''' current p_DeviceViewType.
    ''' </summary>
    Friend Sub LoadViewCombo(Optional ByVal reload As Boolean = False)

        Try
            'LOAD COMBO TOOL MODE
            If Me.TscViewCombo.Items.Count = 0 Or reload = True Then
                ' The old data source is detached first, so setting DisplayMember and ValueMember
                ' does not act on the previous table.
                Me.TscViewCombo.ComboBox.DataSource = Nothing
                ' CopyToDataTable raises an exception when no view is active. The Catch takes it,
                ' and the combo stays without a data source.
                Dim dt As DataTable = pRefData_DS.tView.Select("IsActive = TRUE", "ID, SortOrder", DataViewRowState.CurrentRows).CopyToDataTable
                Me.TscViewCombo.ComboBox.DisplayMember = "Name"
                Me.TscViewCombo.ComboBox.ValueMember = "ID"
                Me.TscViewCombo.ComboBox.DataSource = dt
            End If

            ' The stored view index is applied only if the combo has that many items. Otherwise
            ' the current selection is kept.
            If p_DeviceViewType >= 0 And p_DeviceViewType < Me.TscViewCombo.Items.Count Then Me.TscViewCombo.SelectedIndex = p_DeviceViewType

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

    End Sub

    ''' <summary>
    ''' The two activation columns are shown only when their setting allows it and the tool is
    ''' sending to a device. Their DataTable default values come from the same settings object.
    ''' </summary>
    Friend Sub UpdateActivateAndLogicColumn()
        Try
            Me.dgvMain_ActivateAfterTransfer.Visible = pInitSettings.ActivateAfterTransferColumnShow And p_ToolMode = EnuToolMode.TransferToDevice
            Me.dgvMain_EnableLogicWhenActivated.Visible = pInitSettings.EnableLogicWhenActivatedColumnShow And p_ToolMode = EnuToolMode.TransferToDevice
            ' A DataColumn DefaultValue applies to rows created afterwards, so rows that already
            ' exist keep their values.
            Me.Utils_DS.DeviceList.Columns(Me.dgvMain_ActivateAfterTransfer.DataPropertyName).DefaultValue = pInitSettings.ActivateAfterTransferColumnDefault
            Me.Utils_DS.DeviceList.Columns(Me.dgvMain_EnableLogicWhenActivated.DataPropertyName).DefaultValue = pInitSettings.EnableLogicWhenActivatedColumnDefault
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the extra columns for view_ID. It removes every extra column from both the table
    ''' and the grid, copies the view's column rows into p_dtViewColumn, and adds one DataTable
    ''' column and one grid column for each. With view_ID 0 or less, only the removal runs, which
    ''' leaves just the basic columns.
    ''' </summary>
    Private Sub LoadCustomViewColumn(view_ID As Integer)

        Try
            'INITIALIZE
            ModUtility.CleanDeviceListDTFromExtraColumn(Me.Utils_DS.DeviceList)
            ModUtility.CleanDeviceListDGVFromExtraColumn(Me.dgvMain)

            'LOAD COLUMN
            If view_ID > 0 Then
                'ok, è nella logica del codice iniziale
                Me.dgvMain.SuspendLayout()

                'LECTURA DE COLUMNAS DE USUARIO Y CREACION DE COLUMNAS EN tViewColumn
                If p_dtViewColumn Is Nothing Then p_dtViewColumn = New RefData_DS.tViewColumnDataTable
                ' p_dtViewColumn is reused across calls and emptied here, so rows of the previous
                ' view do not carry over into the merge.
                p_dtViewColumn.Clear()

                ' The filter adds one to the index it is given: view_ID 2 selects the tViewColumn
                ' rows whose View_ID is 3.
                Dim sFilterViewCustomSort As String = "View_ID = " & (view_ID + 1).ToString
                Dim strColDTName As String = ""
                Dim strColDGVName As String = ""
                ' Text length limits: STRING takes the view column's MaxLength, STRUCT takes 255,
                ' and every other type takes 30.
                Dim iMaxLength As Integer = 30

                Dim dvColumView As New DataView(pRefData_DS.tViewColumn, sFilterViewCustomSort, "View_ID", DataViewRowState.CurrentRows)
                If Not dvColumView Is Nothing Then
                    'LOAD VIEW COLUMN
                    p_dtViewColumn.Merge(dvColumView.ToTable)

                    For Each drViewColumn As RefData_DS.tViewColumnRow In p_dtViewColumn.Rows
                        strColDTName = ModUtility.GetDTViewColumnName(drViewColumn)

                        'MAX LENGTH
                        Select Case drViewColumn.DataType.ToUpper
                            Case "STRING"
                                iMaxLength = drViewColumn.MaxLength
                            Case "STRUCT"
                                iMaxLength = 255
                            Case Else
                                iMaxLength = 30
                        End Select

                        'CREATE DATATABLE COLUMN
                        Dim newDataColum As New DataColumn
                        With newDataColum
                            .AllowDBNull = True
                            .AutoIncrement = False
                            .AutoIncrementSeed = 0
                            .AutoIncrementStep = 1
                            .Caption = drViewColumn.DisplayLabel

                            'ENUM / BOOLEAN
                            If drViewColumn.DataType.ToUpper = "ENUM" Or drViewColumn.DataType.ToUpper = "BOOLEAN" Then
                                .DataType = GetType(System.Int32)
                                .DefaultValue = -1
                            Else
                                .DataType = GetType(System.String)
                                .MaxLength = iMaxLength
                                .DefaultValue = ""
                            End If

                            .Expression = ""
                            .ColumnName = strColDTName
                            .ReadOnly = False
                            .Unique = False
                        End With
                        Me.Utils_DS.DeviceList.Columns.Add(newDataColum)
                        ' Marks all rows unchanged again after the schema change.
                        Me.Utils_DS.DeviceList.AcceptChanges()


                        'CREATE COLUMN DATA GRID VIEW
                        strColDGVName = ModUtility.GetDGVViewColumnName(drViewColumn)

                        Select Case drViewColumn.DataType.ToUpper
                            Case "ENUM", "BOOLEAN"
                                Dim dtViewEnum As New Utils_DS.EnumSetDataTable

                                If drViewColumn.DataType.ToUpper = "ENUM" Then
                                    ' A negative PropertyEnumSet_ID gives an empty value list, so
                                    ' the combo offers only the blank entry.
                                    If drViewColumn.PropertyEnumSet_ID >= 0 Then
                                        dtViewEnum.Merge(ClsEnum.m_MSEA_Dictionary.GetMSEAEnumSetFromDictionary(drViewColumn.PropertyEnumSet_ID.ToString))
                                    Else
                                        dtViewEnum.Clear()
                                    End If
                                Else
                                    'BOOLEAN
                                    dtViewEnum.Rows.Add(0, "False")
                                    dtViewEnum.Rows.Add(1, "True")
                                End If
                                dtViewEnum.Rows.Add(-1, " ")

                                Dim dgvcbRes As DataGridViewComboBoxColumn = New DataGridViewComboBoxColumn
                                With dgvcbRes
                                    .Name = strColDGVName
                                    ' Headers run over two lines, the display label above the
                                    ' property name. AutoResizeColumnHeadersHeight is called after
                                    ' each column so the taller header fits.
                                    .HeaderText = drViewColumn.DisplayLabel & vbNewLine & drViewColumn.PropertyDisplayName
                                    .DataPropertyName = strColDTName
                                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
                                    .Visible = True
                                    .DataSource = dtViewEnum
                                    .DisplayMember = "EnumString"
                                    .ValueMember = "EnumID"
                                    ' Each combo column keeps its enum set ID in Tag.
                                    .Tag = drViewColumn.PropertyEnumSet_ID
                                End With
                                Me.dgvMain.Columns.Add(dgvcbRes)

                            Case "STRUCT"
                                Dim dgvcbRes As DataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
                                With dgvcbRes
                                    .Name = strColDGVName
                                    .HeaderText = drViewColumn.DisplayLabel & vbNewLine & drViewColumn.PropertyDisplayName
                                    .DataPropertyName = strColDTName
                                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
                                    .Visible = True
                                    ' STRUCT columns are read-only in the grid and tagged
                                    ' "STRUCT:" plus the PropertyID, for example "STRUCT:12".
                                    .Tag = "STRUCT:" & drViewColumn.PropertyID.ToString
                                    .MaxInputLength = iMaxLength
                                    .ReadOnly = True
                                End With
                                Me.dgvMain.Columns.Add(dgvcbRes)

                            Case Else
                                Dim dgvcbRes As DataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
                                With dgvcbRes
                                    .Name = strColDGVName
                                    .HeaderText = drViewColumn.DisplayLabel & vbNewLine & drViewColumn.PropertyDisplayName
                                    .DataPropertyName = strColDTName
                                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
                                    .Visible = True
                                    .MaxInputLength = iMaxLength
                                End With
                                Me.dgvMain.Columns.Add(dgvcbRes)
                        End Select
                        Me.dgvMain.AutoResizeColumnHeadersHeight()
                    Next
                    dvColumView.Dispose()
                    dvColumView = Nothing
                End If
                Me.dgvMain.ResumeLayout()

                ' Setting the data source to Nothing and then back to the BindingSource list makes
                ' the grid bind again, so it picks up the table columns added above.
                Me.dgvMain.DataSource = Nothing
                Me.dgvMain.DataSource = Me.DeviceList_BS.List
                Me.dgvMain.Refresh()
            End If

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

#End Region

#Region "UI DataGrid"

    ''' <summary>
    ''' Turns the toolbar buttons, the view combo, the log, firmware and multicast controls on or
    ''' off together. It then locks or unlocks the grid with the opposite flag in mode 1. Pass
    ''' excludeBottomLine to leave the bottom panel in its current state.
    ''' </summary>
    Friend Sub EnableAllEditControl(ByVal action As Boolean, Optional ByVal excludeBottomLine As Boolean = False)

        Try
            tsbAdd.Enabled = action
            tsbDelete.Enabled = action
            tsbEdit.Enabled = action
            tsbImport.Enabled = action
            tsbExport.Enabled = action

            TscViewCombo.Enabled = action

            TsbShowLog.Enabled = action

            TscIncludeFirmware.Enabled = action

            tsbNeverMulticast.Enabled = action

            If Not excludeBottomLine Then
                tlpBottomLine1.Enabled = action
            End If

            Call ReadOnlyMainDataGridView(Not action, 1, p_ToolMode)

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' action True locks, and modeType chooses the scope. 0 locks the whole grid. 1 sets each basic
    ''' column from the tool mode. 2 sets the network configuration columns, but only those that are
    ''' visible. Any other modeType only refreshes the grid.
    ''' </summary>
    Friend Sub ReadOnlyMainDataGridView(ByVal action As Boolean, ByVal modeType As Integer, toolMode As EnuToolMode)

        Try
            'INISIALIZE
            Dim bIsTransferToDevice As Boolean = (toolMode = EnuToolMode.TransferToDevice)
            Dim bIsTransferToComputer As Boolean = (toolMode = EnuToolMode.TransferToComputer)
            Dim bIsReadWriteAttribute As Boolean = (toolMode = EnuToolMode.ReadWriteAttribute)
            Dim bIsOnlineCommand As Boolean = (toolMode = EnuToolMode.OnlineCommand)

            With Me.dgvMain
                .SuspendLayout()

                Select Case modeType
                    Case 0
                        .ReadOnly = action

                    Case 1
                        'TRANSFER TO COMPUTER / TO DEVICE
                        Me.dgvMain_Selected.ReadOnly = action
                        Me.dgvMain_Selected.Visible = Not action
                        ' Name columns can be edited only in a mode not listed here, such as
                        ' TransferToDevice. The instance number can also be edited in
                        ' ReadWriteAttribute. For example, ReadWriteAttribute with action False
                        ' leaves InstanceNumber editable and ComputerName read-only.
                        Me.dgvMain_ComputerName.ReadOnly = bIsTransferToComputer Or bIsReadWriteAttribute Or bIsOnlineCommand Or action
                        Me.dgvMain_SystemName.ReadOnly = bIsTransferToComputer Or bIsReadWriteAttribute Or bIsOnlineCommand Or action
                        Me.dgvMain_DeviceName.ReadOnly = bIsTransferToComputer Or bIsReadWriteAttribute Or bIsOnlineCommand Or action

                        Me.dgvMain_InstanceNumber.ReadOnly = bIsTransferToComputer Or bIsOnlineCommand Or action
                        Me.dgvMain_CAFfilename.ReadOnly = action
                        ' The browse button shows only in the two transfer modes and only while
                        ' the grid is unlocked.
                        Me.dgvMain_BrowseCAFFilename.Visible = (bIsTransferToDevice Or bIsTransferToComputer) And Not action

                        ' Model, controller number and MAC address are always read-only, whatever
                        ' the mode.
                        Me.dgvMain_ModelName.ReadOnly = True
                        Me.dgvMain_ControllerNumber.ReadOnly = True
                        Me.dgvMain_MACAddress.ReadOnly = True

                    Case 2 'NW CONFIGURATION COLUMN
                        ' Columns that are hidden keep their current ReadOnly state.
                        If Me.dgvMain_DHCPEnabled.Visible Then
                            Me.dgvMain_DHCPEnabled.ReadOnly = action
                        End If

                        If Me.dgvMain_IPAddress.Visible Then
                            Me.dgvMain_IPAddress.ReadOnly = action
                        End If

                        If Me.dgvMain_IPMask.Visible Then
                            Me.dgvMain_IPMask.ReadOnly = action
                        End If

                        If Me.dgvMain_IPRouter.Visible Then
                            Me.dgvMain_IPRouter.ReadOnly = action
                        End If

                        If Me.dgvMain_ForceBootDownload.Visible Then
                            Me.dgvMain_ForceBootDownload.ReadOnly = action
                        End If

                        If Me.dgvMain_ForceMainDownload.Visible Then
                            Me.dgvMain_ForceMainDownload.ReadOnly = action
                        End If
                End Select

                .ResumeLayout()

                .Refresh()
            End With

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Shows or hides the download status and attempt columns together. IsValidDeviceListData calls
    ''' this with False before it marks any errors.
    ''' </summary>
    Friend Sub ShowDownloadStatusColumn(ByVal action As Boolean)
        Try
            Me.dgvMain_DownloadStatus.Visible = action
            Me.DgvMain_Attempt.Visible = action
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Shows or hides only the load action column.
    ''' </summary>
    Friend Sub ShowLoadActionDisplayColumn(ByVal action As Boolean)
        Try
            Me.dgvMain_LoadActionDisplay.Visible = action
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

#End Region


End Class
