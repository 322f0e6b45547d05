' Moves field controller lists between Excel workbooks and the program's DeviceList table, in
' three layouts (01, 02 and 03), each with its own typed table. Import runs in two steps. A
' Load...FromExcel function reads a worksheet into the matching layout table, keyed by
' ControllerNumber on BACnet_IP or by MACAddress on BACnet_MSTP. The matching Import...DT function
' then merges those rows into DeviceList, either updating matched devices or appending new ones.
' Export runs the other way: an Export...DT function copies DeviceList rows into a layout table,
' and SaveDTToExcel writes a table through the template and sheet chosen by export type 1 to 3.
' When the view ID is positive, import and export refill the shared p_dtViewColumn with the column
' definitions of view ID + 1, and progress is shown on a caller-supplied label and progress bar.
Option Explicit On
Imports SolreTra.Garvevex.BasicServices
Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' The only state these functions share is the global p_dtViewColumn table, which every import and
''' export with a positive view ID clears and refills, and which the import functions pass on to the
''' row updaters.
''' </summary>
Module ModImpExpExcel
    Private ReadOnly m_LastView_ID As Integer

#Region " Import"

    ''' <summary>
    ''' Reads the workbook at ExcelFilename into a new ieDeviceList01 table and returns it. It
    ''' returns Nothing when the user cancels, the read fails or an exception is caught. Cancel and
    ''' failure are already reported to the user by message box, so a caller only needs to test for
    ''' Nothing before handing the table to ImportDeviceList01DT.
    ''' </summary>
    Friend Function LoadDeviceList01DTFromExcel(ByVal ExcelFilename As String, View_ID As Integer) _
    As ImpExpExcel_DS.ieDeviceList01DataTable
        Dim RetVal As ImpExpExcel_DS.ieDeviceList01DataTable = Nothing

        Try
            Dim m_clsExcel As New ClsExcel_xlsx
            Dim fb As ClsExcel_xlsx.ImportFeedback

            Dim dtXls As New ImpExpExcel_DS.ieDeviceList01DataTable
            Dim dtImportColsDefinition As New ImpExpExcel_DS.ImportColumnsDefinitionDataTable

            Dim DeviceListAllowNull = False
            Dim ColIsKey As Boolean

            ' Whatever columns AddCustomViewColumn returns for View_ID are merged in first, so the
            ' definition loop below also declares them to the reader, each as a non-key column.
            dtXls.Merge(AddCustomViewColumn(View_ID, pRefData_DS.tViewColumn))

            With dtXls
                ' Each column gets one definition row: its name, the key flag, the allow-null flag
                ' (False for every column here), the key flag a second time, and its MaxLength. At
                ' most one column is key: ControllerNumber under BACnet_IP, MACAddress under
                ' BACnet_MSTP, and none under any other bus type.
                For Each dc As DataColumn In dtXls.Columns
                    Select Case dc.ColumnName
                        Case .ControllerNumberColumn.ColumnName
                            ColIsKey = False
                            If p_ComunicationBusType = EnuComunicationBusType.BACnet_IP Then
                                ColIsKey = True
                            End If
                        Case .MACAddressColumn.ColumnName
                            ColIsKey = False
                            If p_ComunicationBusType = EnuComunicationBusType.BACnet_MSTP Then
                                ColIsKey = True
                            End If
                        Case Else
                            ColIsKey = False
                    End Select
                    ' Example on BACnet_MSTP: the MACAddress column is defined as (MACAddress,
                    ' True, False, True, its MaxLength), while ControllerNumber gets
                    ' (ControllerNumber, False, False, False, its MaxLength).
                    dtImportColsDefinition.AddImportColumnsDefinitionRow(dc.ColumnName, ColIsKey, DeviceListAllowNull, ColIsKey, dc.MaxLength)
                Next
            End With

            ' The reader fills dtXls in place from the file and reports the outcome only through
            ' the returned feedback object, which is why every later branch inspects fb rather
            ' than dtXls.
            fb = m_clsExcel.ExcelWkSht2DataTable(dtXls, dtImportColsDefinition, ExcelFilename, 0)

            ' Cancelled is tested before Success, so a cancelled read shows only the information
            ' box, and RetVal stays Nothing.
            If fb.Cancelled Then
                MsgBox("The 'Import process' has been cancelled by the user.", MsgBoxStyle.Information + MsgBoxStyle.OkOnly)
            Else
                If Not fb.Success Then
                    ' Two error numbers get their own text: -2147024864 is reported as the file
                    ' being open in another application, and -500 as a workbook without the
                    ' expected tab. Every other number gets the generic message, and in all three
                    ' cases the function returns Nothing.
                    Select Case fb.ErrorNumber
                        Case -2147024864
                            MsgBox("The Excel file you selected is already opened by another application!" & vbCrLf & vbCrLf & _
                                   "Please make sure to close it and try again.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Import Error.")
                        Case -500
                            MsgBox("The Excel file you selected is NOT valid to import a 'Field Controller List'!" & vbCrLf & vbCrLf & _
                                   "Please be sure to use the correct template having the correct 'tab name'.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Import Error.")
                        Case Else
                            MsgBox("Something went wrong with the import!", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Import Error.")
                    End Select
                Else
                    ' The columns named in ColumnCollection are dropped from dtXls. That makes the
                    ' Columns collection, which the import function later passes to the row
                    ' updater as dcc, match what the sheet held.
                    If Not fb.ColumnCollection Is Nothing Then
                        'Identify the missing but declared ImportColumns...
                        For Each dr As KeyValuePair(Of String, Int32) In fb.ColumnCollection
                            ' DataColumnCollection.Remove throws when no column by that name
                            ' exists; such an exception lands in the Catch below, and the function
                            ' then returns Nothing.
                            dtXls.Columns.Remove(dr.Key.ToString)
                        Next
                    End If

                    RetVal = dtXls
                End If
            End If
        Catch ex As Exception
            RetVal = Nothing
            ' Exceptions are not rethrown: ErrHnd receives this module's full type name, the
            ' method name and the message, with the same False argument used by every handler in
            ' this module.
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Merges layout 01 sheet rows into dtDeviceList. A sheet row whose identifiers match an
    ''' existing device updates that device. An unmatched row is appended as a new, undiscovered
    ''' device, unless p_ProcessStep is ManualImport, in which case it is dropped. The function
    ''' returns -99 when it finishes without an exception, including when either table is Nothing or
    ''' the sheet table is empty, and -999 after a caught exception.
    ''' </summary>
    Friend Function ImportDeviceList01DT(ByRef dtDeviceList As Utils_DS.DeviceListDataTable,
                 ByRef dtieDeviceList01 As ImpExpExcel_DS.ieDeviceList01DataTable,
                 ByVal ImportType As Integer,
                 ByRef lblProgress As System.Windows.Forms.Label, ByRef progrBar As System.Windows.Forms.ProgressBar, View_ID As Integer) As Integer

        Dim RetVal As Integer

        ' No line after this one changes RetVal except the Catch, so -99 is also the value
        ' returned on a normal run.
        RetVal = -99

        Try
            Dim dr As Utils_DS.DeviceListRow = Nothing
            Dim i As Integer

            Dim dcc As DataColumnCollection
            Dim dcn As UInt32
            Dim rowIdx As Integer
            Dim DV As DataView

            i = 0

            ' When either table is Nothing or the sheet table has no rows, the progress controls
            ' are left untouched and nothing is merged.
            If Not dtDeviceList Is Nothing And Not dtieDeviceList01 Is Nothing Then
                If dtieDeviceList01.Rows.Count > 0 Then

                    i = dtieDeviceList01.Rows.Count

                    ' The bar gets one step per sheet row, but only rows with a non-zero key
                    ' advance it, so a sheet with skipped rows leaves the bar short of Maximum.
                    progrBar.Minimum = 0
                    progrBar.Maximum = i
                    progrBar.Value = 0

                    progrBar.Visible = True
                    progrBar.Refresh()
                    ' DoEvents lets the form repaint and process queued messages before the long
                    ' loop. This also means other UI events of the same form can run while this
                    ' function is still working.
                    Application.DoEvents()

                    lblProgress.Text = progrBar.Value.ToString & "/" & progrBar.Maximum.ToString
                    lblProgress.Visible = True
                    lblProgress.Refresh()
                    Application.DoEvents()

                    ' These are the sheet table's columns after the load step trimmed them; the
                    ' same collection is passed to every UpdateDeviceList01Row call.
                    dcc = dtieDeviceList01.Columns

                    ' With a positive View_ID, p_dtViewColumn is created if missing, emptied, and
                    ' filled with the tViewColumn rows whose View_ID equals View_ID + 1; for
                    ' example, View_ID 2 loads the rows stored under 3. With zero or less, the
                    ' updater receives p_dtViewColumn as an earlier call left it.
                    If View_ID > 0 Then
                        If p_dtViewColumn Is Nothing Then
                            p_dtViewColumn = New RefData_DS.tViewColumnDataTable
                        End If
                        p_dtViewColumn.Clear()
                        DV = New DataView(pRefData_DS.tViewColumn, "View_ID = " & (View_ID + 1).ToString, "View_ID", DataViewRowState.CurrentRows)

                        If Not DV Is Nothing Then
                            'Loading selected columns into the column datatable
                            p_dtViewColumn.Merge(DV.ToTable)
                            DV.Dispose()
                            DV = Nothing
                        End If
                    End If

                    dcn = 0
                    rowIdx = 0

                    For Each dr1 As ImpExpExcel_DS.ieDeviceList01Row In dtieDeviceList01.Rows
                        ' dcn holds the key for the current bus type: the parsed ControllerNumber
                        ' on BACnet_IP, or the parsed MACAddress on BACnet_MSTP. Only these two
                        ' bus types assign it, and it starts at zero.
                        Select Case p_ComunicationBusType
                            Case EnuComunicationBusType.BACnet_IP
                                dcn = GetUInt(dr1.ControllerNumber, 0, 0)
                            Case EnuComunicationBusType.BACnet_MSTP
                                dcn = GetUInt(dr1.MACAddress, 0, 0)
                        End Select

                        ' A row whose key comes out as zero is skipped entirely: nothing is added,
                        ' nothing is updated, rowIdx does not advance and the progress bar does
                        ' not move.
                        If dcn > 0 Then 'DNC parsing was successful
                            ' All three identifiers (ControllerNumber, InstanceNumber and
                            ' MACAddress) are passed whatever the bus type; how they decide a
                            ' match is up to FindByControllerNumber.
                            dr = FindByControllerNumber(dtDeviceList, GetUInt(dr1.ControllerNumber, 0, 0), GetULng(dr1.InstanceNumber, 0, 0), GetByte(dr1.MACAddress, 0, 0))

                            ' A new row is built only when no device matched and the step is not
                            ' ManualImport. It starts as not discovered, and only its bus key is
                            ' set here; every other column is filled by the updater.
                            If dr Is Nothing And Not (p_ProcessStep = ProcessSteps.ManualImport) Then
                                dr = dtDeviceList.NewDeviceListRow

                                dr.Discovered = False

                                Select Case p_ComunicationBusType
                                    Case EnuComunicationBusType.BACnet_IP
                                        dr.ControllerNumber = GetUInt(dr1.ControllerNumber, 0, 0)
                                    Case EnuComunicationBusType.BACnet_MSTP
                                        dr.MACAddress = GetByte(dr1.MACAddress, 0, 0)
                                End Select

                                ' rowIdx counts processed sheet rows, new and matched alike, so
                                ' RowIndex follows sheet order. Example: for sheet rows keyed 5, 0
                                ' and 7, the first gets RowIndex 1, the zero-keyed row is skipped,
                                ' and the third gets RowIndex 2.
                                rowIdx += 1
                                dr.RowIndex = rowIdx 'id

                                'Update all columns except Key columns
                                ' cargando valores a columnas del renglon
                                UpdateDeviceList01Row(dr, dr1, dcc, dtDeviceList, ImportType, True, View_ID, p_dtViewColumn)

                                ' The row is added only after UpdateDeviceList01Row has filled it
                                ' (called with True here and False for matched rows), so the table
                                ' never holds the half-filled row.
                                dtDeviceList.AddDeviceListRow(dr)
                            ElseIf Not dr Is Nothing Then
                                ' A matched device gets the next RowIndex, and the update then
                                ' runs on the row returned by a second lookup made with the same
                                ' three identifiers.
                                rowIdx += 1
                                dr.RowIndex = rowIdx 'id
                                UpdateDeviceList01Row(FindByControllerNumber(dtDeviceList, GetUInt(dr1.ControllerNumber, 0, 0), GetULng(dr1.InstanceNumber, 0, 0), GetByte(dr1.MACAddress, 0, 0)), dr1, dcc, dtDeviceList, ImportType, False, View_ID, p_dtViewColumn)
                            End If

                            ' The guard keeps Value from passing Maximum, because a ProgressBar
                            ' throws when Value is set above Maximum.
                            If progrBar.Value < progrBar.Maximum Then
                                progrBar.Value += 1
                                progrBar.Refresh()
                                lblProgress.Text = progrBar.Value.ToString & "/" & progrBar.Maximum.ToString
                                lblProgress.Refresh()
                                System.Windows.Forms.Application.DoEvents()
                            End If
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            ' -999 tells the caller that an exception stopped the merge part way. Rows handled
            ' before that point stay in dtDeviceList.
            RetVal = -999
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Runs the same reading procedure as the layout 01 loader, but on the ieDeviceList02 table. It
    ''' returns the filled table, or Nothing after a cancel, a failed read or a caught exception.
    ''' </summary>
    Friend Function LoadDeviceList02DTFromExcel(ByVal ExcelFilename As String, View_ID As Integer) _
   As ImpExpExcel_DS.ieDeviceList02DataTable
        Dim RetVal As ImpExpExcel_DS.ieDeviceList02DataTable = Nothing

        Try
            Dim m_clsExcel As New ClsExcel_xlsx
            Dim fb As ClsExcel_xlsx.ImportFeedback

            Dim dtXls As New ImpExpExcel_DS.ieDeviceList02DataTable
            Dim dtImportColsDefinition As New ImpExpExcel_DS.ImportColumnsDefinitionDataTable

            Dim DeviceListAllowNull = False
            Dim ColIsKey As Boolean

            ' The view columns are merged into the layout 02 table before definitions are built,
            ' so they are read from the sheet like the fixed columns.
            dtXls.Merge(AddCustomViewColumn(View_ID, pRefData_DS.tViewColumn))

            With dtXls
                For Each dc As DataColumn In dtXls.Columns
                    Select Case dc.ColumnName
                        Case .ControllerNumberColumn.ColumnName
                            ColIsKey = False
                            If p_ComunicationBusType = EnuComunicationBusType.BACnet_IP Then
                                ColIsKey = True
                            End If
                        Case .MACAddressColumn.ColumnName
                            ColIsKey = False
                            If p_ComunicationBusType = EnuComunicationBusType.BACnet_MSTP Then
                                ColIsKey = True
                            End If
                        Case Else
                            ColIsKey = False
                    End Select
                    ' As in layout 01, only the bus key column is defined as key, and no column
                    ' accepts null.
                    dtImportColsDefinition.AddImportColumnsDefinitionRow(dc.ColumnName, ColIsKey, DeviceListAllowNull, ColIsKey, dc.MaxLength)
                Next
            End With

            fb = m_clsExcel.ExcelWkSht2DataTable(dtXls, dtImportColsDefinition, ExcelFilename, 0)

            If fb.Cancelled Then
                MsgBox("The 'Import process' has been cancelled by the user.", MsgBoxStyle.Information + MsgBoxStyle.OkOnly)
            Else
                If Not fb.Success Then
                    Select Case fb.ErrorNumber
                        Case -2147024864
                            MsgBox("The Excel file you selected is already opened by another application!" & vbCrLf & vbCrLf & _
                                   "Please make sure to close it and try again.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Import Error.")
                        Case -500
                            MsgBox("The Excel file you selected is NOT valid to import a 'Field Controller List'!" & vbCrLf & vbCrLf & _
                                   "Please be sure to use the correct template having the correct 'tab name'.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Import Error.")
                        Case Else
                            MsgBox("Something went wrong with the import!", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Import Error.")
                    End Select
                Else
                    ' After a successful read, the declared columns the sheet lacked are removed,
                    ' so the returned table's columns are those the import step may pass on.
                    If Not fb.ColumnCollection Is Nothing Then
                        'Identify the missing but declared ImportColumns...
                        For Each dr As KeyValuePair(Of String, Int32) In fb.ColumnCollection
                            dtXls.Columns.Remove(dr.Key.ToString)
                        Next
                    End If

                    RetVal = dtXls
                End If
            End If
        Catch ex As Exception
            RetVal = Nothing
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Merges layout 02 sheet rows into dtDeviceList with the same key, lookup and ManualImport
    ''' rules as ImportDeviceList01DT, filling rows through UpdateDeviceList02Row. It returns -99 on
    ''' a normal run and -999 after a caught exception.
    ''' </summary>
    Friend Function ImportDeviceList02DT(ByRef dtDeviceList As Utils_DS.DeviceListDataTable,
                 ByRef dtieDeviceList02 As ImpExpExcel_DS.ieDeviceList02DataTable,
                 ByVal ImportType As Integer,
                 ByRef lblProgress As System.Windows.Forms.Label, ByRef progrBar As System.Windows.Forms.ProgressBar, View_ID As Integer) As Integer

        Dim RetVal As Integer

        RetVal = -99

        Try
            Dim dr As Utils_DS.DeviceListRow = Nothing
            Dim dcn As UInt32
            Dim i As Integer
            Dim NewRow As Boolean
            Dim dcc As DataColumnCollection
            Dim rowIdx As Integer

            Dim DV As DataView

            dcn = 0
            i = 0

            NewRow = False

            If Not dtDeviceList Is Nothing And Not dtieDeviceList02 Is Nothing Then
                If dtieDeviceList02.Rows.Count > 0 Then
                    i = dtieDeviceList02.Rows.Count

                    progrBar.Minimum = 0
                    progrBar.Maximum = i
                    progrBar.Value = 0

                    progrBar.Visible = True
                    progrBar.Refresh()
                    Application.DoEvents()

                    lblProgress.Text = progrBar.Value.ToString & "/" & progrBar.Maximum.ToString
                    lblProgress.Visible = True
                    lblProgress.Refresh()
                    Application.DoEvents()

                    dcc = dtieDeviceList02.Columns

                    ' The view columns for View_ID + 1 are reloaded into the shared p_dtViewColumn
                    ' only for a positive View_ID; otherwise the table is passed on unchanged.
                    If View_ID > 0 Then
                        If p_dtViewColumn Is Nothing Then
                            p_dtViewColumn = New RefData_DS.tViewColumnDataTable
                        End If
                        p_dtViewColumn.Clear()
                        DV = New DataView(pRefData_DS.tViewColumn, "View_ID = " & (View_ID + 1).ToString, "View_ID", DataViewRowState.CurrentRows)

                        If Not DV Is Nothing Then
                            'Loading selected columns into the column datatable
                            p_dtViewColumn.Merge(DV.ToTable)
                            DV.Dispose()
                            DV = Nothing
                        End If
                    End If

                    dcn = 0
                    rowIdx = 0

                    For Each dr1 As ImpExpExcel_DS.ieDeviceList02Row In dtieDeviceList02.Rows
                        Select Case p_ComunicationBusType
                            Case EnuComunicationBusType.BACnet_IP
                                dcn = GetUInt(dr1.ControllerNumber, 0, 0)
                            Case EnuComunicationBusType.BACnet_MSTP
                                dcn = GetUInt(dr1.MACAddress, 0, 0)
                        End Select

                        ' Zero keys are skipped here too, so neither the row count written to
                        ' RowIndex nor the progress bar includes them.
                        If dcn > 0 Then 'DNC parsing was successful
                            dr = FindByControllerNumber(dtDeviceList, GetUInt(dr1.ControllerNumber, 0, 0), GetULng(dr1.InstanceNumber, 0, 0), GetByte(dr1.MACAddress, 0, 0))

                            ' In ManualImport an unmatched sheet row falls through both branches
                            ' and is ignored; only existing devices can be changed.
                            If dr Is Nothing And Not (p_ProcessStep = ProcessSteps.ManualImport) Then
                                dr = dtDeviceList.NewDeviceListRow

                                NewRow = True

                                dr.Discovered = False

                                Select Case p_ComunicationBusType
                                    Case EnuComunicationBusType.BACnet_IP
                                        dr.ControllerNumber = GetUInt(dr1.ControllerNumber, 0, 0)
                                    Case EnuComunicationBusType.BACnet_MSTP
                                        dr.MACAddress = GetByte(dr1.MACAddress, 0, 0)
                                End Select

                                ' RowIndex numbering restarts at 1 on every call, so a second
                                ' import renumbers the devices it touches in the new sheet's
                                ' order.
                                rowIdx += 1
                                dr.RowIndex = rowIdx

                                'Update all columns except Key columns
                                UpdateDeviceList02Row(dr, dr1, dcc, dtDeviceList, ImportType, True, View_ID, p_dtViewColumn)

                                dtDeviceList.AddDeviceListRow(dr)
                            ElseIf Not dr Is Nothing Then
                                NewRow = False
                                rowIdx += 1
                                dr.RowIndex = rowIdx

                                ' The matched device is fetched again with the same identifiers
                                ' before UpdateDeviceList02Row runs with False, the flag this
                                ' function uses for existing rows.
                                UpdateDeviceList02Row(FindByControllerNumber(dtDeviceList, GetUInt(dr1.ControllerNumber, 0, 0), GetULng(dr1.InstanceNumber, 0, 0), GetByte(dr1.MACAddress, 0, 0)), dr1, dcc, dtDeviceList, ImportType, False, View_ID, p_dtViewColumn)
                            End If

                            ' Progress advances once per processed row and never beyond Maximum.
                            If progrBar.Value < progrBar.Maximum Then
                                progrBar.Value += 1
                                progrBar.Refresh()
                                lblProgress.Text = progrBar.Value.ToString & "/" & progrBar.Maximum.ToString
                                lblProgress.Refresh()
                                System.Windows.Forms.Application.DoEvents()
                            End If
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            RetVal = -999
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Reads a layout 03 workbook into a new ieDeviceList03 table. The result, or Nothing on
    ''' cancel, failure or exception, is what ImportDeviceList03DT expects as input.
    ''' </summary>
    Friend Function LoadDeviceList03DTFromExcel(ByVal ExcelFilename As String, View_ID As Integer) _
   As ImpExpExcel_DS.ieDeviceList03DataTable
        Dim RetVal As ImpExpExcel_DS.ieDeviceList03DataTable = Nothing

        Try
            Dim m_clsExcel As New ClsExcel_xlsx
            Dim fb As ClsExcel_xlsx.ImportFeedback

            Dim dtXls As New ImpExpExcel_DS.ieDeviceList03DataTable
            Dim dtImportColsDefinition As New ImpExpExcel_DS.ImportColumnsDefinitionDataTable

            Dim DeviceListAllowNull = False
            Dim ColIsKey As Boolean

            dtXls.Merge(AddCustomViewColumn(View_ID, pRefData_DS.tViewColumn))

            With dtXls
                For Each dc As DataColumn In dtXls.Columns
                    'Remark: used when the external device is defined by its controller number.
                    Select Case dc.ColumnName
                        Case .ControllerNumberColumn.ColumnName
                            ColIsKey = False
                            If p_ComunicationBusType = EnuComunicationBusType.BACnet_IP Then
                                ColIsKey = True
                            End If
                        Case .MACAddressColumn.ColumnName
                            ColIsKey = False
                            If p_ComunicationBusType = EnuComunicationBusType.BACnet_MSTP Then
                                'NOTE that  attribute MACAddress is mandatory for MSTP devices.
                                ColIsKey = True
                            End If
                        Case Else
                            ColIsKey = False
                    End Select

                    ' Definitions for layout 03 follow the same key rule: the bus key column is
                    ' marked as key twice, and no column allows null.
                    dtImportColsDefinition.AddImportColumnsDefinitionRow(dc.ColumnName, ColIsKey, DeviceListAllowNull, ColIsKey, dc.MaxLength)
                Next
            End With

            fb = m_clsExcel.ExcelWkSht2DataTable(dtXls, dtImportColsDefinition, ExcelFilename, 0)

            If fb.Cancelled Then
                MsgBox("The 'Import process' has been cancelled by the user.", MsgBoxStyle.Information + MsgBoxStyle.OkOnly)
            Else
                ' A failed read reports the same three message cases as the other loaders, and the
                ' function returns Nothing.
                If Not fb.Success Then
                    Select Case fb.ErrorNumber
                        Case -2147024864
                            MsgBox("The Excel file you selected is already opened by another application!" & vbCrLf & vbCrLf & _
                                   "Please make sure to close it and try again.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Import Error.")
                        Case -500
                            MsgBox("The Excel file you selected is NOT valid to import a 'Field Controller List'!" & vbCrLf & vbCrLf & _
                                   "Please be sure to use the correct template having the correct 'tab name'.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Import Error.")
                        Case Else
                            MsgBox("Something went wrong with the import!", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Import Error.")
                    End Select
                Else
                    If Not fb.ColumnCollection Is Nothing Then
                        'Identify the missing but declared ImportColumns...
                        For Each dr As KeyValuePair(Of String, Int32) In fb.ColumnCollection
                            dtXls.Columns.Remove(dr.Key.ToString)
                        Next
                    End If

                    RetVal = dtXls
                End If
            End If
        Catch ex As Exception
            RetVal = Nothing
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Merges layout 03 sheet rows into dtDeviceList. The lookup, new-row creation, ManualImport
    ''' skip and RowIndex numbering match the other import functions, and rows are filled through
    ''' UpdateDeviceList03Row. It returns -99 on a normal run and -999 after a caught exception.
    ''' </summary>
    Friend Function ImportDeviceList03DT(ByRef dtDeviceList As Utils_DS.DeviceListDataTable,
                 ByRef dtieDeviceList03 As ImpExpExcel_DS.ieDeviceList03DataTable,
                 ByVal ImportType As Integer,
                 ByRef lblProgress As System.Windows.Forms.Label, ByRef progrBar As System.Windows.Forms.ProgressBar, View_ID As Integer) As Integer

        Dim RetVal As Integer

        RetVal = -99

        Try
            Dim dr As Utils_DS.DeviceListRow = Nothing
            Dim i As Integer

            Dim dcc As DataColumnCollection
            Dim dcn As UInt32
            Dim rowIdx As Integer
            Dim DV As DataView

            i = 0

            If Not dtDeviceList Is Nothing And Not dtieDeviceList03 Is Nothing Then
                If dtieDeviceList03.Rows.Count > 0 Then

                    i = dtieDeviceList03.Rows.Count

                    progrBar.Minimum = 0
                    progrBar.Maximum = i
                    progrBar.Value = 0

                    progrBar.Visible = True
                    progrBar.Refresh()
                    Application.DoEvents()

                    lblProgress.Text = progrBar.Value.ToString & "/" & progrBar.Maximum.ToString
                    lblProgress.Visible = True
                    lblProgress.Refresh()
                    Application.DoEvents()

                    dcc = dtieDeviceList03.Columns

                    ' The view definitions loaded here are the ones UpdateDeviceList03Row receives
                    ' for every row of this call.
                    If View_ID > 0 Then
                        If p_dtViewColumn Is Nothing Then
                            p_dtViewColumn = New RefData_DS.tViewColumnDataTable
                        End If
                        p_dtViewColumn.Clear()
                        DV = New DataView(pRefData_DS.tViewColumn, "View_ID = " & (View_ID + 1).ToString, "View_ID", DataViewRowState.CurrentRows)

                        If Not DV Is Nothing Then
                            'Loading selected columns into the column datatable
                            p_dtViewColumn.Merge(DV.ToTable)
                            DV.Dispose()
                            DV = Nothing
                        End If
                    End If

                    dcn = 0
                    rowIdx = 0

                    For Each dr1 As ImpExpExcel_DS.ieDeviceList03Row In dtieDeviceList03.Rows
                        Select Case p_ComunicationBusType
                            Case EnuComunicationBusType.BACnet_IP
                                dcn = GetUInt(dr1.ControllerNumber, 0, 0)
                            Case EnuComunicationBusType.BACnet_MSTP
                                dcn = GetUInt(dr1.MACAddress, 0, 0)
                        End Select

                        ' Only rows with a non-zero key for the current bus type are merged.
                        If dcn > 0 Then 'DNC parsing was successful
                            dr = FindByControllerNumber(dtDeviceList, GetUInt(dr1.ControllerNumber, 0, 0), GetULng(dr1.InstanceNumber, 0, 0), GetByte(dr1.MACAddress, 0, 0))

                            ' New devices get Discovered set to False and only the bus key before
                            ' the updater fills the remaining columns.
                            If dr Is Nothing And Not (p_ProcessStep = ProcessSteps.ManualImport) Then
                                dr = dtDeviceList.NewDeviceListRow

                                dr.Discovered = False

                                Select Case p_ComunicationBusType
                                    Case EnuComunicationBusType.BACnet_IP
                                        dr.ControllerNumber = GetUInt(dr1.ControllerNumber, 0, 0)
                                    Case EnuComunicationBusType.BACnet_MSTP
                                        dr.MACAddress = GetByte(dr1.MACAddress, 0, 0)
                                End Select

                                rowIdx += 1
                                dr.RowIndex = rowIdx 'id

                                'Update all columns except Key columns
                                ' cargando valores a columnas del renglon
                                UpdateDeviceList03Row(dr, dr1, dcc, dtDeviceList, ImportType, True, View_ID, p_dtViewColumn)

                                dtDeviceList.AddDeviceListRow(dr)
                            ElseIf Not dr Is Nothing Then
                                rowIdx += 1
                                dr.RowIndex = rowIdx 'id
                                ' The second lookup uses the same three identifiers as the one
                                ' above, so it targets the device just given its RowIndex.
                                UpdateDeviceList03Row(FindByControllerNumber(dtDeviceList, GetUInt(dr1.ControllerNumber, 0, 0), GetULng(dr1.InstanceNumber, 0, 0), GetByte(dr1.MACAddress, 0, 0)), dr1, dcc, dtDeviceList, ImportType, False, View_ID, p_dtViewColumn)
                            End If

                            If progrBar.Value < progrBar.Maximum Then
                                progrBar.Value += 1
                                progrBar.Refresh()
                                lblProgress.Text = progrBar.Value.ToString & "/" & progrBar.Maximum.ToString
                                lblProgress.Refresh()
                                System.Windows.Forms.Application.DoEvents()
                            End If
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            RetVal = -999
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try

        Return RetVal
    End Function

#End Region

#Region " Export"

    ''' <summary>
    ''' Builds a layout 01 table from every row of dtDeviceList and returns it for writing to Excel.
    ''' It returns Nothing when dtDeviceList is Nothing or an exception is caught. An empty
    ''' dtDeviceList yields a table with columns but no rows, and the progress controls stay
    ''' untouched.
    ''' </summary>
    Friend Function ExportDeviceList01DT(ByVal excelFilename As String, _
                             ByRef dtDeviceList As Utils_DS.DeviceListDataTable,
                             ByRef lblProgress As System.Windows.Forms.Label,
                             ByRef progrBar As System.Windows.Forms.ProgressBar,
                             view_ID As Integer) _
    As DataTable
        Dim RetVal As DataTable = Nothing

        Try
            Dim dtXls As New ImpExpExcel_DS.ieDeviceList01DataTable
            Dim dr As ImpExpExcel_DS.ieDeviceList01Row = Nothing
            Dim i As Integer = 0

            If Not dtDeviceList Is Nothing Then
                ' With a positive view_ID, p_dtViewColumn is refilled from the tViewColumn rows
                ' whose View_ID equals view_ID + 1, and one extra column per loaded row is
                ' appended to dtXls.
                If view_ID > 0 Then
                    If p_dtViewColumn Is Nothing Then
                        p_dtViewColumn = New RefData_DS.tViewColumnDataTable
                    End If
                    p_dtViewColumn.Clear()
                    Dim colName As String = ""
                    Dim colLength As Integer = 20
                    Dim DV As New DataView(pRefData_DS.tViewColumn, "View_ID = " & (view_ID + 1).ToString, "View_ID", DataViewRowState.CurrentRows)

                    If Not DV Is Nothing Then
                        'Loading selected columns into the column datatable
                        p_dtViewColumn.Merge(DV.ToTable)

                        For Each viewCol As RefData_DS.tViewColumnRow In p_dtViewColumn.Rows
                            colName = GetDTViewColumnName(viewCol)
                            ' Column width follows the view column's data type, compared in upper
                            ' case: STRING keeps its own MaxLength, STRUCT gets 255, and anything
                            ' else gets 20. For example, an ENUM column ends up with MaxLength 20.
                            Select Case viewCol.DataType.ToUpper
                                Case "STRING"
                                    colLength = viewCol.MaxLength
                                Case "STRUCT"
                                    colLength = 255
                                Case Else
                                    colLength = 20
                            End Select

                            ' Every extra column is a nullable string with an empty-string default
                            ' and the view's DisplayLabel as caption. Its name comes from
                            ' GetDTViewColumnName, the same name used below to read the value from
                            ' DeviceList.
                            Dim dc As New DataColumn
                            With dc
                                .AllowDBNull = True
                                .AutoIncrement = False
                                .AutoIncrementSeed = 0
                                .AutoIncrementStep = 1
                                .Caption = viewCol.DisplayLabel
                                .DataType = GetType(String)
                                .DefaultValue = ""
                                .Expression = ""
                                .MaxLength = colLength
                                .ColumnName = colName
                                .ReadOnly = False
                                .Unique = False
                            End With
                            dtXls.Columns.Add(dc)
                        Next

                        dtXls.AcceptChanges()
                        DV.Dispose()
                        DV = Nothing
                    End If
                End If

                If dtDeviceList.Rows.Count > 0 Then
                    i = dtDeviceList.Rows.Count

                    ' The bar is sized to the DeviceList row count, and every row advances it by
                    ' one, including any row that comes out as Nothing.
                    progrBar.Minimum = 0
                    progrBar.Maximum = i
                    progrBar.Value = 0

                    progrBar.Visible = True
                    progrBar.Refresh()
                    Application.DoEvents()

                    lblProgress.Text = progrBar.Value.ToString & "/" & progrBar.Maximum.ToString
                    lblProgress.Visible = True
                    lblProgress.Refresh()
                    Application.DoEvents()

                    For Each drDevice As Utils_DS.DeviceListRow In dtDeviceList.Rows
                        If Not drDevice Is Nothing Then
                            ' Fixed fields are copied one by one. Boolean fields go through
                            ' GetStrFromBln, and the numeric identifiers become their ToString
                            ' text.
                            dr = dtXls.NewieDeviceList01Row
                            With dr
                                .Selected = GetStrFromBln(drDevice.Selected, "False", "False")
                                .ComputerName = drDevice.ComputerName
                                .SystemName = drDevice.SystemName
                                .DeviceName = drDevice.DeviceName
                                .ModelName = drDevice.ModelName
                                .ControllerNumber = drDevice.ControllerNumber.ToString
                                .MACAddress = drDevice.MACAddress.ToString
                                .InstanceNumber = drDevice.InstanceNumber.ToString
                                .CAFFilename = drDevice.CAFfilename
                                .DHCPEnabled = GetStrFromBln(drDevice.DHCPEnabled, "False", "False")
                                .IPAddress = drDevice.IPAddress
                                .IPMask = drDevice.IPMask
                                .IPRouter = drDevice.IPRouter
                                .ActivateAfterTransfer = GetStrFromBln(drDevice.ActivateAfterTransfer, "False", "False")
                                .EnableLogicWhenActivated = GetStrFromBln(drDevice.EnableLogicWhenActivated, "False", "False")
                                .ForceBootDownload = GetStrFromBln(drDevice.ForceBootDownload, "False", "False")
                                .ForceMainDownload = GetStrFromBln(drDevice.ForceMainDownload, "False", "False")
                            End With

                            ' Each custom value is read from DeviceList by the column name the
                            ' view gives. If DeviceList has no such column, indexing throws, and
                            ' the whole export returns Nothing.
                            If view_ID > 0 Then
                                Dim fieldName As String = ""
                                For Each customCol As RefData_DS.tViewColumnRow In p_dtViewColumn.Rows
                                    fieldName = GetDTViewColumnName(customCol)
                                    ' ENUM and BOOLEAN values that GetInt reads as negative are
                                    ' not copied, so the cell keeps the empty-string default.
                                    ' Values of all other types are copied as they are. Example: a
                                    ' BOOLEAN value of -98 exports as an empty cell in this
                                    ' layout.
                                    If customCol.DataType.ToUpper = "ENUM" Or customCol.DataType.ToUpper = "BOOLEAN" Then
                                        If Not GetInt(drDevice(fieldName), 0, 0) < 0 Then
                                            dr(fieldName) = drDevice(fieldName)
                                        End If
                                    Else
                                        dr(fieldName) = drDevice(fieldName)
                                    End If
                                Next
                            End If

                            ' The row is added after all custom columns are set, so each exported
                            ' row is complete when it enters dtXls.
                            dtXls.AddieDeviceList01Row(dr)
                        End If

                        If progrBar.Value < progrBar.Maximum Then
                            progrBar.Value += 1
                            progrBar.Refresh()
                            lblProgress.Text = progrBar.Value.ToString & "/" & progrBar.Maximum.ToString
                            lblProgress.Refresh()
                            System.Windows.Forms.Application.DoEvents()
                        End If
                    Next
                End If

                ' The table is returned even when DeviceList had no rows, so the caller can still
                ' write a file containing only the headers.
                RetVal = dtXls
            End If
        Catch ex As Exception
            RetVal = Nothing
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Works like ExportDeviceList01DT for layout 02, which also carries Discovered, Status,
    ''' MainCodeVersion and BootCodeVersion. It returns Nothing when dtDeviceList is Nothing or an
    ''' exception is caught.
    ''' </summary>
    Friend Function ExportDeviceList02DT(ByVal ExcelFilename As String,
                             ByRef dtDeviceList As Utils_DS.DeviceListDataTable,
                             ByRef lblProgress As System.Windows.Forms.Label,
                             ByRef progrBar As System.Windows.Forms.ProgressBar,
                             View_ID As Integer) _
       As DataTable
        Dim RetVal As DataTable = Nothing

        Try
            Dim dtXls As New ImpExpExcel_DS.ieDeviceList02DataTable
            Dim dr As ImpExpExcel_DS.ieDeviceList02Row = Nothing
            Dim i As Integer = 0

            If Not dtDeviceList Is Nothing Then
                ' The extra view columns are built exactly as in layout 01, from the rows stored
                ' under View_ID + 1.
                If View_ID > 0 Then
                    If p_dtViewColumn Is Nothing Then
                        p_dtViewColumn = New RefData_DS.tViewColumnDataTable
                    End If
                    p_dtViewColumn.Clear()
                    Dim colName As String = ""
                    Dim colLength As Integer = 20
                    Dim DV As New DataView(pRefData_DS.tViewColumn, "View_ID = " & (View_ID + 1).ToString, "View_ID", DataViewRowState.CurrentRows)

                    If Not DV Is Nothing Then
                        'Loading selected columns into the column datatable
                        p_dtViewColumn.Merge(DV.ToTable)

                        For Each viewCol As RefData_DS.tViewColumnRow In p_dtViewColumn.Rows
                            colName = GetDTViewColumnName(viewCol)
                            ' STRING columns keep their declared MaxLength, STRUCT columns get
                            ' 255, and all other types get 20.
                            Select Case viewCol.DataType.ToUpper
                                Case "STRING"
                                    colLength = viewCol.MaxLength
                                Case "STRUCT"
                                    colLength = 255
                                Case Else
                                    colLength = 20
                            End Select

                            Dim dc As New DataColumn
                            With dc
                                .AllowDBNull = True
                                .AutoIncrement = False
                                .AutoIncrementSeed = 0
                                .AutoIncrementStep = 1
                                .Caption = viewCol.DisplayLabel
                                .DataType = GetType(String)
                                .DefaultValue = ""
                                .Expression = ""
                                .MaxLength = colLength
                                .ColumnName = colName
                                .ReadOnly = False
                                .Unique = False
                            End With
                            dtXls.Columns.Add(dc)
                        Next

                        dtXls.AcceptChanges()
                        DV.Dispose()
                        DV = Nothing
                    End If
                End If

                If dtDeviceList.Rows.Count > 0 Then
                    i = dtDeviceList.Rows.Count

                    progrBar.Minimum = 0
                    progrBar.Maximum = i
                    progrBar.Value = 0

                    progrBar.Visible = True
                    progrBar.Refresh()
                    Application.DoEvents()

                    lblProgress.Text = progrBar.Value.ToString & "/" & progrBar.Maximum.ToString
                    lblProgress.Visible = True
                    lblProgress.Refresh()
                    Application.DoEvents()

                    For Each drDevice As Utils_DS.DeviceListRow In dtDeviceList.Rows
                        If Not drDevice Is Nothing Then
                            ' Status and the two code versions are copied directly, without
                            ' conversion; booleans are turned into text through GetStrFromBln.
                            dr = dtXls.NewieDeviceList02Row
                            With dr
                                .Selected = GetStrFromBln(drDevice.Selected, "False", "False")
                                .Discovered = GetStrFromBln(drDevice.Discovered, "False", "False")
                                .Status = drDevice.Status
                                .ComputerName = drDevice.ComputerName
                                .SystemName = drDevice.SystemName
                                .DeviceName = drDevice.DeviceName
                                .ModelName = drDevice.ModelName
                                .ControllerNumber = drDevice.ControllerNumber.ToString
                                .MACAddress = drDevice.MACAddress.ToString
                                .InstanceNumber = drDevice.InstanceNumber.ToString
                                .CAFFilename = drDevice.CAFfilename
                                .DHCPEnabled = GetStrFromBln(drDevice.DHCPEnabled, "False", "False")
                                .IPAddress = drDevice.IPAddress
                                .IPMask = drDevice.IPMask
                                .IPRouter = drDevice.IPRouter
                                .ActivateAfterTransfer = GetStrFromBln(drDevice.ActivateAfterTransfer, "False", "False")
                                .EnableLogicWhenActivated = GetStrFromBln(drDevice.EnableLogicWhenActivated, "False", "False")
                                .MainCodeVersion = drDevice.MainCodeVersion
                                .BootCodeVersion = drDevice.BootCodeVersion
                                .ForceBootDownload = GetStrFromBln(drDevice.ForceBootDownload, "False", "False")
                                .ForceMainDownload = GetStrFromBln(drDevice.ForceMainDownload, "False", "False")
                            End With

                            ' Negative ENUM and BOOLEAN values are left at the empty default here
                            ' as well; every other custom value is copied unchanged.
                            If View_ID > 0 Then
                                Dim fieldName As String = ""
                                For Each customCol As RefData_DS.tViewColumnRow In p_dtViewColumn.Rows
                                    fieldName = GetDTViewColumnName(customCol)
                                    If customCol.DataType.ToUpper = "ENUM" Or customCol.DataType.ToUpper = "BOOLEAN" Then
                                        If Not GetInt(drDevice(fieldName), 0, 0) < 0 Then
                                            dr(fieldName) = drDevice(fieldName)
                                        End If
                                    Else
                                        dr(fieldName) = drDevice(fieldName)
                                    End If
                                Next
                            End If

                            dtXls.AddieDeviceList02Row(dr)
                        End If

                        If progrBar.Value < progrBar.Maximum Then
                            progrBar.Value += 1
                            progrBar.Refresh()
                            lblProgress.Text = progrBar.Value.ToString & "/" & progrBar.Maximum.ToString
                            lblProgress.Refresh()
                            System.Windows.Forms.Application.DoEvents()
                            ' Here the message queue is pumped three times per row, against once
                            ' in the other loops, which lets more queued UI work run between rows.
                            System.Windows.Forms.Application.DoEvents()
                            System.Windows.Forms.Application.DoEvents()
                        End If
                    Next
                End If

                RetVal = dtXls
            End If
        Catch ex As Exception
            RetVal = Nothing
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Builds the layout 03 table, which keeps only the selection, discovery, status and identity
    ''' fields plus any view columns. It returns Nothing when dtDeviceList is Nothing or an
    ''' exception is caught.
    ''' </summary>
    Friend Function ExportDeviceList03DT(ByVal ExcelFilename As String,
                             ByRef dtDeviceList As Utils_DS.DeviceListDataTable,
                             ByRef lblProgress As System.Windows.Forms.Label,
                             ByRef progrBar As System.Windows.Forms.ProgressBar,
                             View_ID As Integer) _
       As DataTable
        Dim RetVal As DataTable = Nothing

        Try
            Dim dtXls As New ImpExpExcel_DS.ieDeviceList03DataTable
            Dim dr As ImpExpExcel_DS.ieDeviceList03Row = Nothing
            Dim i As Integer = 0

            If Not dtDeviceList Is Nothing Then
                ' For a positive View_ID, the view rows stored under View_ID + 1 define the extra
                ' columns of this layout and decide which DeviceList fields are exported.
                If View_ID > 0 Then
                    If p_dtViewColumn Is Nothing Then
                        p_dtViewColumn = New RefData_DS.tViewColumnDataTable
                    End If
                    p_dtViewColumn.Clear()
                    Dim colName As String = ""
                    Dim colLength As Integer = 20
                    Dim DV As New DataView(pRefData_DS.tViewColumn, "View_ID = " & (View_ID + 1).ToString, "View_ID", DataViewRowState.CurrentRows)

                    If Not DV Is Nothing Then
                        'Loading selected columns into the column datatable
                        p_dtViewColumn.Merge(DV.ToTable)

                        For Each viewCol As RefData_DS.tViewColumnRow In p_dtViewColumn.Rows
                            colName = GetDTViewColumnName(viewCol)
                            Select Case viewCol.DataType.ToUpper
                                Case "STRING"
                                    colLength = viewCol.MaxLength
                                Case "STRUCT"
                                    colLength = 255
                                Case Else
                                    colLength = 20
                            End Select

                            Dim dc As New DataColumn
                            With dc
                                .AllowDBNull = True
                                .AutoIncrement = False
                                .AutoIncrementSeed = 0
                                .AutoIncrementStep = 1
                                .Caption = viewCol.DisplayLabel
                                .DataType = GetType(String)
                                .DefaultValue = ""
                                .Expression = ""
                                .MaxLength = colLength
                                .ColumnName = colName
                                .ReadOnly = False
                                .Unique = False
                            End With
                            dtXls.Columns.Add(dc)
                        Next

                        dtXls.AcceptChanges()
                        DV.Dispose()
                        DV = Nothing
                    End If
                End If

                If dtDeviceList.Rows.Count > 0 Then
                    i = dtDeviceList.Rows.Count

                    progrBar.Minimum = 0
                    progrBar.Maximum = i
                    progrBar.Value = 0

                    progrBar.Visible = True
                    progrBar.Refresh()
                    Application.DoEvents()

                    lblProgress.Text = progrBar.Value.ToString & "/" & progrBar.Maximum.ToString
                    lblProgress.Visible = True
                    lblProgress.Refresh()
                    Application.DoEvents()

                    For Each drDevice As Utils_DS.DeviceListRow In dtDeviceList.Rows
                        If Not drDevice Is Nothing Then
                            dr = dtXls.NewieDeviceList03Row
                            ' Only eight fixed fields are copied in this layout; the numeric
                            ' identifiers are written as text.
                            With dr
                                .Selected = GetStrFromBln(drDevice.Selected, "False", "False")
                                .Discovered = GetStrFromBln(drDevice.Discovered, "False", "False")
                                .Status = drDevice.Status
                                .DeviceName = drDevice.DeviceName
                                .ModelName = drDevice.ModelName
                                .ControllerNumber = drDevice.ControllerNumber.ToString
                                .MACAddress = drDevice.MACAddress.ToString
                                .InstanceNumber = drDevice.InstanceNumber.ToString
                            End With

                            If View_ID > 0 Then
                                Dim fieldName As String = ""
                                For Each customCol As RefData_DS.tViewColumnRow In p_dtViewColumn.Rows
                                    fieldName = GetDTViewColumnName(customCol)
                                    ' Unlike the other layouts, a negative ENUM or BOOLEAN value
                                    ' is not always left blank here: the Else branch turns some of
                                    ' them into markers.
                                    If customCol.DataType.ToUpper = "ENUM" Or customCol.DataType.ToUpper = "BOOLEAN" Then
                                        If Not GetInt(drDevice(fieldName), 0, 0) < 0 Then
                                            dr(fieldName) = drDevice(fieldName)
                                        Else
                                            ' -99 becomes '<Write Error>' and -98 becomes '<Read
                                            ' Error>'. -1 and any other negative value leave the
                                            ' cell at its empty-string default. Example: an ENUM
                                            ' attribute holding -99 exports as '<Write Error>',
                                            ' while one holding -5 exports as an empty cell.
                                            Select Case GetInt(drDevice(fieldName), 0, 0)
                                                Case -99
                                                    dr(fieldName) = "<Write Error>"
                                                Case -98
                                                    dr(fieldName) = "<Read Error>"
                                                Case -1
                                            End Select
                                        End If
                                    Else
                                        dr(fieldName) = drDevice(fieldName)
                                    End If
                                Next
                            End If

                            dtXls.AddieDeviceList03Row(dr)
                        End If

                        If progrBar.Value < progrBar.Maximum Then
                            progrBar.Value += 1
                            progrBar.Refresh()
                            lblProgress.Text = progrBar.Value.ToString & "/" & progrBar.Maximum.ToString
                            lblProgress.Refresh()
                            System.Windows.Forms.Application.DoEvents()
                        End If
                    Next
                End If

                ' As in the other exports, a DeviceList with no rows still returns the table with
                ' all its columns.
                RetVal = dtXls
            End If
        Catch ex As Exception
            RetVal = Nothing
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Maps export types 1, 2 and 3 to the worksheet names of the three layouts. Any other type
    ''' yields an empty string; the '&lt;ERROR&gt;' value is returned only from the Catch.
    ''' </summary>
    Friend Function GetXlsSheetName(ExportType As Integer) As String
        Dim sheetName As String = String.Empty
        Try
            Select Case ExportType
                Case 1
                    sheetName = "FC_List_01"
                Case 2
                    sheetName = "FC_List_02"
                Case 3
                    sheetName = "FC_List_03"
            End Select
        Catch ex As Exception
            sheetName = "<ERROR>"
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
        Return sheetName
    End Function

    ''' <summary>
    ''' Maps export types 1 to 3 to the template workbook file names. Any other type yields an empty
    ''' string, which makes SaveDTToExcel skip writing and return an empty string.
    ''' </summary>
    Friend Function GetTemplateName(ExportType As Integer) As String
        Dim xlsTemplate As String = ""
        Try
            Select Case ExportType
                Case 1
                    xlsTemplate = "01_FC_List_Basic_v1.2_Template.xlsx"
                Case 2
                    xlsTemplate = "02_FC_List_Complete_v1.2_Template.xlsx"
                Case 3
                    xlsTemplate = "03_FC_List_RWAttribute_v1.0_Template.xlsx"
            End Select
        Catch ex As Exception
            xlsTemplate = "<ERROR>"
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
        Return xlsTemplate
    End Function

    ''' <summary>
    ''' Writes dt_Export to excelFilename through the template and sheet chosen by exportType,
    ''' passing view_ID on, and returns the writer's feedback string. It returns an empty string for
    ''' an unknown export type, for an empty feedback and after a caught exception, so an empty
    ''' result does not tell these cases apart.
    ''' </summary>
    Friend Function SaveDTToExcel(ByRef dt_Export As DataTable, excelFilename As String, exportType As Integer, view_ID As Integer) As String
        Dim RetVal As String = String.Empty

        Try
            Dim clsExcel As New ClsExcel_xlsx
            Dim feedback As String = ""

            'set sheetname
            Dim sheetname As String = GetXlsSheetName(exportType)

            'set template name
            Dim xlsTemplate As String = GetTemplateName(exportType)

            'Create excel From a DataTable (Considering a customized template, Part1)
            If Not String.IsNullOrEmpty(xlsTemplate) Then

                'feedback is an XML string containing the VALID excel column index to be used for fetching data
                'Example: <cols ALARM="2" Circuit_Name="1" PROPAGATE_ALARM_TO_PARENT="3" Presence_Sensor="4" />.
                feedback = clsExcel.Datatable2ExcelFileWTemplateAndExtra(dt_Export, xlsTemplate, excelFilename, view_ID, sheetname)
            End If

            ' Only a non-empty feedback replaces the empty default, so RetVal is either the
            ' writer's string or String.Empty.
            If Not String.IsNullOrEmpty(feedback) Then
                RetVal = feedback
            End If

        Catch ex As Exception
            RetVal = String.Empty
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, ex.Message, False)
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Releases a COM reference through Marshal.ReleaseComObject and discards any exception, so
    ''' passing Nothing or a non-COM object ends without any error being raised or reported.
    ''' </summary>
    Private Sub ReleaseComObject(ByVal obj As Object)
        Try
            Marshal.ReleaseComObject(obj)
            obj = Nothing
        Catch ex As Exception
        End Try
    End Sub

#End Region

End Module
