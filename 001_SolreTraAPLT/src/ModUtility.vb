' Gathers the shared helpers of a WinForms device-transfer tool. They convert loosely typed values
' (the GetBln, GetInt, GetUInt, GetDbl family), validate and style DataGridView cells and
' TextBoxes, and keep a Utils_DS device list in step with grid edits, discovery results and
' spreadsheet imports. Device rows are matched by instance number or by MAC address, chosen from
' the bus type or from the form of the device address. Many methods read module-level state such
' as p_ToolMode, p_ProcessStep, pInitSettings and pobjControllerInfo. Dynamic view columns are
' named by GetDTViewColumnName and GetDGVViewColumnName, and the Clean...FromExtraColumn methods
' later remove them by those name prefixes. Methods typically catch their own exceptions and
' return a fallback value, usually after passing the error to ErrHnd.
Imports Serilog
Imports SolreTra.Tools
Imports SolreTra.Tools.Garvevex
Imports SolreTra.Tools.Garvevex.Constants
Imports SolreTra.Tools.Garvevex.Classes
Imports SolreTra.Tools.Garvevex.DataTypes
Imports SolreTra.Tools.Garvevex.Objects
Imports SolreTra.Tools.Garvevex.Modeling.Control
Imports SolreTra.Tools.Garvevex.DeviceMessaging
Imports SolreTra.Tools.Garvevex.DeviceLoading
Imports SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers

Imports System.ComponentModel
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Windows.Forms
Imports System.Xml

Module ModUtility
    Friend Function GetApplicationVersion() As String
        Dim functReturnValue As String = String.Empty

        Try
            If My.Application.Info.Version.Revision = 99 Then
                functReturnValue = My.Application.Info.Version.Major.ToString & "." & _
                                     My.Application.Info.Version.Minor.ToString & "." & _
                                     My.Application.Info.Version.Build.ToString & "." & _
                                     "xx"
            Else
                functReturnValue = My.Application.Info.Version.ToString
            End If

        Catch ex As Exception
            functReturnValue = String.Empty
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functReturnValue
    End Function

    ''' <summary>
    ''' Produces the DataTable column name for a view column as "_v" + View_ID + "_c" + ID, so
    ''' View_ID 4 and ID 7 give "_v4_c7". AddCustomViewColumn creates columns under these names, the
    ''' UpdateDeviceList0xRow methods read and write them, and the Clean...DTFromExtraColumn methods
    ''' later remove every column starting with "_v". A Nothing row yields an empty string.
    ''' </summary>
    Friend Function GetDTViewColumnName(ByRef dr As RefData_DS.tViewColumnRow) As String
        Dim functReturnValue As String = String.Empty

        Try
            If dr IsNot Nothing Then
                functReturnValue = "_v" & dr.View_ID.ToString & "_c" & dr.ID.ToString
            End If

        Catch ex As Exception
            functReturnValue = String.Empty
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functReturnValue
    End Function

    ''' <summary>
    ''' Grid counterpart of GetDTViewColumnName with a "_dgv" prefix, so View_ID 4 and ID 7 give
    ''' "_dgv_v4_c7". CleanDeviceListDGVFromExtraColumn removes grid columns by that prefix.
    ''' </summary>
    Friend Function GetDGVViewColumnName(ByRef dr As RefData_DS.tViewColumnRow) As String
        Dim functReturnValue As String = String.Empty

        Try
            If dr IsNot Nothing Then
                functReturnValue = "_dgv_v" & dr.View_ID.ToString & "_c" & dr.ID.ToString
            End If

        Catch ex As Exception
            functReturnValue = String.Empty
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functReturnValue
    End Function

    ''' <summary>
    ''' Opens the current download log in Notepad. Nothing happens when pobjDownloadLog is Nothing,
    ''' and a missing log file shows an information box instead.
    ''' </summary>
    Friend Sub ShowLogFile()
        Try
            If pobjDownloadLog IsNot Nothing Then
                If File.Exists(pobjDownloadLog.LogFullFilename) Then
                    ' The log is opened only when it sits directly in the user's Logs folder.
                    ' Path.GetDirectoryName on a path ending in "\Logs\" returns the Logs folder
                    ' itself, so both sides compare as folder paths. A log kept anywhere else is
                    ' skipped without a message.
                    If Path.GetDirectoryName(pobjDownloadLog.LogFullFilename) = _
                        Path.GetDirectoryName(pGlobalInfo.CurrentUsersAppPath & "\Logs\") Then
                        System.Diagnostics.Process.Start("Notepad.Exe", pobjDownloadLog.LogFullFilename)
                    End If
                Else
                    MsgBox("Sorry, there is no log file to show.", MsgBoxStyle.Information, "Show Log file")
                End If
            End If
        Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Formats endTime minus startTime as text such as "1 hour 5 min 3 sec", leaving out zero
    ''' parts. Milliseconds appear only when hours, minutes and seconds are all zero, so 250 ms
    ''' gives "250 msec" but 1.25 s gives "1 sec". An exactly zero span returns an empty string.
    ''' </summary>
    Friend Function GetDurationString(ByVal startTime As Date, ByVal endTime As Date) As String
        Dim functREturnValue As String
        Try
            Dim TS As TimeSpan = endTime - startTime
            Dim iHours As Integer = 0
            Dim iMins As Integer = 0
            Dim iSecs As Integer = 0
            Dim iMsecs As Integer = 0
            Dim sHours As String = ""
            Dim sMins As String = ""
            Dim sSecs As String = ""
            Dim sMsecs As String = ""

            ' Reads the component parts of the span (Hours, Minutes, Seconds), not TotalHours and
            ' the other totals.
            iHours = TS.Hours
            If iHours > 0 Then
                sHours = iHours.ToString & " hour"
            End If
            iMins = TS.Minutes
            If iMins > 0 Then
                sMins = iMins.ToString & " min"
            End If
            iSecs = TS.Seconds
            If iSecs > 0 Then
                sSecs = iSecs.ToString & " sec"
            End If
            If iHours = 0 And iMins = 0 And iSecs = 0 Then
                iMsecs = TS.Milliseconds
                If iMsecs > 0 Then
                    sMsecs = iMsecs.ToString & " msec"
                End If
            End If
            ' The four optional parts are appended in order, each preceded by a space only when
            ' the result already holds text, so no leading or doubled spaces appear.
            functREturnValue = ""
            If sHours.Length > 0 Then
                If functREturnValue.Length > 0 Then
                    functREturnValue &= " "
                End If
                functREturnValue &= sHours
            End If
            If sMins.Length > 0 Then
                If functREturnValue.Length > 0 Then
                    functREturnValue &= " "
                End If
                functREturnValue &= sMins
            End If
            If sSecs.Length > 0 Then
                If functREturnValue.Length > 0 Then
                    functREturnValue &= " "
                End If
                functREturnValue &= sSecs
            End If
            If sMsecs.Length > 0 Then
                If functREturnValue.Length > 0 Then
                    functREturnValue &= " "
                End If
                functREturnValue &= sMsecs
            End If

        Catch ex As Exception
            functREturnValue = String.Empty
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functREturnValue

    End Function

    ''' <summary>
    ''' Removes the dynamic view columns, whose names start with "_v" as built by
    ''' GetDTViewColumnName, from an import table so only its fixed schema columns remain.
    ''' </summary>
    Friend Sub CleanieDeviceList01DTFromExtraColumn(ByRef dt As ImpExpExcel_DS.ieDeviceList01DataTable)
        Try
            Dim dictionaryOfcolumns As New Dictionary(Of Integer, String)
            dictionaryOfcolumns.Clear()
            Dim colCount As Integer = 0

            ' Names are collected first and removed in a second loop, because removing from
            ' dt.Columns while For Each enumerates it would throw an InvalidOperationException.
            ' The dictionary key is only a running counter.
            For Each col As DataColumn In dt.Columns
                If Left(col.ColumnName, "_v".Length) = "_v" Then
                    dictionaryOfcolumns.Add(colCount, col.ColumnName)
                    colCount += 1
                End If
            Next

            For Each kvp As KeyValuePair(Of Integer, String) In dictionaryOfcolumns
                ' The prefix match is case-sensitive and compares only the first two characters of
                ' each name.
                If dt.Columns.Contains(kvp.Value.ToString) Then
                    dt.Columns.Remove(kvp.Value)
                End If
            Next

        Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

    End Sub

    ''' <summary>
    ''' Same two-pass removal of "_v" columns as CleanieDeviceList01DTFromExtraColumn, for the
    ''' second import table layout.
    ''' </summary>
    Friend Sub CleanieDeviceList02DTFromExtraColumn(ByRef dt As ImpExpExcel_DS.ieDeviceList02DataTable)
    Try
        Dim dictionaryOfcolumns As New Dictionary(Of Integer, String)
        dictionaryOfcolumns.Clear()
        Dim colCount As Integer = 0

        For Each col As DataColumn In dt.Columns
            If Left(col.ColumnName, "_v".Length) = "_v" Then
                dictionaryOfcolumns.Add(colCount, col.ColumnName)
                colCount += 1
            End If
        Next

        For Each kvp As KeyValuePair(Of Integer, String) In dictionaryOfcolumns
            If dt.Columns.Contains(kvp.Value.ToString) Then
                dt.Columns.Remove(kvp.Value)
            End If
        Next

    Catch ex As Exception
        ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
    End Try

    End Sub

    ''' <summary>
    ''' Untyped DataTable version of the same "_v" column cleanup, for tables whose schema is not
    ''' one of the typed import tables.
    ''' </summary>
    Friend Sub CleanDeviceListDTFromExtraColumn(ByRef dt As DataTable)
    Try
        Dim dictionaryOfcolumns As New Dictionary(Of Integer, String)
        dictionaryOfcolumns.Clear()
        Dim colCount As Integer = 0

        For Each col As DataColumn In dt.Columns
            If Left(col.ColumnName, "_v".Length) = "_v" Then
                dictionaryOfcolumns.Add(colCount, col.ColumnName)
                colCount += 1
            End If
        Next

        For Each kvp As KeyValuePair(Of Integer, String) In dictionaryOfcolumns
            If dt.Columns.Contains(kvp.Value.ToString) Then
                dt.Columns.Remove(kvp.Value)
            End If
        Next

    Catch ex As Exception
        ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
    End Try

    End Sub

    ''' <summary>
    ''' Removes dynamic grid columns whose Name starts with "_dgv" (see GetDGVViewColumnName). Names
    ''' are collected first so the column collection is not changed while it is being enumerated.
    ''' </summary>
    Friend Sub CleanDeviceListDGVFromExtraColumn(ByRef dgv As DataGridView)
    Try
        Dim dictionaryOfcolumns As New Dictionary(Of Integer, String)
        dictionaryOfcolumns.Clear()
        Dim colCount As Integer = 0

        For Each col As DataGridViewColumn In dgv.Columns
            If Left(col.Name, "_dgv".Length) = "_dgv" Then
                dictionaryOfcolumns.Add(colCount, col.Name)
                colCount += 1
            End If
        Next

        ' Layout is suspended around the removals so the grid does not lay itself out once per
        ' column. Refresh and DoEvents then repaint it before the caller continues.
        dgv.SuspendLayout()
        For Each kvp As KeyValuePair(Of Integer, String) In dictionaryOfcolumns
            If dgv.Columns.Contains(kvp.Value.ToString) Then
                dgv.Columns.Remove(kvp.Value)
            End If
        Next
        dgv.ResumeLayout()
        dgv.Refresh()
        Application.DoEvents()

    Catch ex As Exception
        ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
    End Try

    End Sub

    ''' <summary>
    ''' The Add, Delete, Edit and Refresh toolstrip buttons share one rule: enabled only when the
    ''' form is not in edit mode and editing is allowed. editMode False with isEditAllowed True
    ''' enables the button, while editMode True disables it whatever isEditAllowed is.
    ''' </summary>
    Friend Function EnableAddToolstripButton(ByVal editMode As Boolean, Optional ByVal isEditAllowed As Boolean = True) As Boolean
        Try
            EnableAddToolstripButton = Not editMode And isEditAllowed

        Catch ex As Exception
            EnableAddToolstripButton = False
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Function

    Friend Function EnableDeleteToolstripButton(ByVal editMode As Boolean, Optional ByVal isEditAllowed As Boolean = True) As Boolean
        Try
            EnableDeleteToolstripButton = Not editMode And isEditAllowed

        Catch ex As Exception
            EnableDeleteToolstripButton = False
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Function

    Friend Function EnableEditToolstripButton(ByVal editMode As Boolean, Optional ByVal isEditAllowed As Boolean = True) As Boolean
        Try
            EnableEditToolstripButton = Not editMode And isEditAllowed

        Catch ex As Exception
            EnableEditToolstripButton = False
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Function

    ''' <summary>
    ''' The inverse of the other toolstrip rules: Cancel is enabled while editMode is True, as long
    ''' as isEditAllowed is also True.
    ''' </summary>
    Friend Function EnableCancelToolstripButton(ByVal editMode As Boolean, Optional ByVal isEditAllowed As Boolean = True) As Boolean
        Try
            EnableCancelToolstripButton = editMode And isEditAllowed 'we don't check the enable edit button here => CANCEL must always work!

        Catch ex As Exception
            EnableCancelToolstripButton = False
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Function

    Friend Function EnableRefreshToolstripButton(ByVal editMode As Boolean, Optional ByVal isEditAllowed As Boolean = True) As Boolean
        Try
            EnableRefreshToolstripButton = Not editMode And isEditAllowed

        Catch ex As Exception
            EnableRefreshToolstripButton = False
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Function

    ''' <summary>
    ''' Switches a TextBox between editable and display state. ReadOnly is used rather than Enabled,
    ''' so in display state the text can still be selected and copied. The back colour comes from
    ''' GetEditModeBackColor.
    ''' </summary>
    Friend Sub SetEditMode_TextBox(ByVal editMode As Boolean, ByRef txt As System.Windows.Forms.TextBox)
        Try
            txt.ReadOnly = Not editMode
            txt.BackColor = GetEditModeBackColor(editMode)
        Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Only the back colour changes; the CheckBox stays clickable in both modes.
    ''' </summary>
    Friend Sub SetEditMode_CheckBox(ByVal editMode As Boolean, ByRef chk As System.Windows.Forms.CheckBox)
        Try
            chk.BackColor = GetEditModeBackColor(editMode)

        Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' In display state the ComboBox uses the Simple style, which shows no drop-down button.
    ''' DropDown style returns it to an editable drop-down list in edit mode.
    ''' </summary>
    Friend Sub SetEditMode_ComboBox(ByVal editMode As Boolean, ByRef cmb As System.Windows.Forms.ComboBox)
        Try
            cmb.BackColor = GetEditModeBackColor(editMode)
            If editMode Then
                cmb.DropDownStyle = ComboBoxStyle.DropDown
            Else
                cmb.DropDownStyle = ComboBoxStyle.Simple
            End If

        Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Alternative to SetEditMode_ComboBox that disables the control outside edit mode instead of
    ''' changing its style.
    ''' </summary>
    Friend Sub SetEditMode_ComboBox2(ByVal editMode As Boolean, ByRef cmb As System.Windows.Forms.ComboBox)
        Try
            cmb.BackColor = GetEditModeBackColor(editMode)
            cmb.Enabled = editMode
        Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' The grid is handled the reverse way from the detail controls. It is disabled while the form
    ''' is in edit mode, so the user cannot move to another row during an edit, and its text is
    ''' greyed to show that.
    ''' </summary>
    Friend Sub SetEditMode_DataGridView(ByVal editMode As Boolean, ByRef dgv As System.Windows.Forms.DataGridView)
        Try
            dgv.Enabled = Not editMode
            If editMode Then
                dgv.DefaultCellStyle.ForeColor = Color.DarkGray
            Else
                dgv.DefaultCellStyle.ForeColor = Color.Black
            End If

        Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' White marks an editable control and COLOR_LIGHTLIGHTGREY a read-only one. Gainsboro is
    ''' returned only if the check itself throws.
    ''' </summary>
    Friend Function GetEditModeBackColor(ByVal editMode As Boolean) As Color
        Dim functReturnValue As Color = COLOR_LIGHTLIGHTGREY
        Try
            If editMode Then
                functReturnValue = Color.White
            End If

        Catch ex As Exception
            functReturnValue = Color.Gainsboro
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functReturnValue
    End Function

    ''' <summary>
    ''' Returns the index of the first selected full row, otherwise the row of the first selected
    ''' cell. Zero comes back for the first row and also when nothing is selected, the grid is
    ''' empty, or obj is not a DataGridView (DirectCast then throws and the Catch returns 0).
    ''' Callers cannot tell these cases apart from the return value.
    ''' </summary>
    Friend Function GetSelectedRowIndex(ByVal obj As Object) As Integer
        Dim functreturnvalue As Integer = 0
        Try
            Dim dgv As DataGridView = Nothing
            dgv = DirectCast(obj, DataGridView)
            If dgv IsNot Nothing Then
                If dgv.Rows.Count > 0 Then
                    If dgv.SelectedRows.Count > 0 Then
                        functreturnvalue = dgv.SelectedRows(0).Index
                    ElseIf dgv.SelectedCells.Count > 0 Then
                        functreturnvalue = dgv.SelectedCells(0).RowIndex
                    End If
                End If
            End If

        Catch ex As Exception
            functreturnvalue = 0
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functreturnvalue
    End Function

    ''' <summary>
    ''' Applies the shared read-only grid look: no row headers, no adding, deleting or row resizing,
    ''' but columns can be reordered and resized. Returns 0 on success and -999 when a property
    ''' setter throws.
    ''' </summary>
    Friend Function InitDataGridViewStyle(ByRef Grid As System.Windows.Forms.DataGridView) As Integer
        Dim functreturnvalue As Integer = -99
        Try
            With Grid
                .BackgroundColor = GRID_BACKGROUNDCOLOR
                .ReadOnly = True
                .RowHeadersWidth = 30
                .RowHeadersVisible = False
                .ColumnHeadersHeight = 30
                .AllowUserToOrderColumns = True
                .AllowUserToResizeColumns = True
                .AllowUserToResizeRows = False
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False
                .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.EnableResizing
            End With
            functreturnvalue = 0
        Catch ex As Exception
            functreturnvalue = -999
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functreturnvalue
    End Function

    ''' <summary>
    ''' Selects a device's row in the main grid of FrmDeviceList. On BACnet/IP the row must match
    ''' both the MAC address and the instance number; on other buses the MAC address alone
    ''' identifies it. A Nothing device row, form or grid makes the call do nothing.
    ''' </summary>
    Friend Sub SelectDGVRowByBusType(ByVal communicationBusType As EnuComunicationBusType, ByRef deviceList As Utils_DS.DeviceListRow, ByRef frmDeviceList As FrmDeviceList)
        Try
            If deviceList IsNot Nothing Then
                If frmDeviceList IsNot Nothing Then
                    If frmDeviceList.dgvMain IsNot Nothing Then
                        If communicationBusType = EnuComunicationBusType.BACnet_IP Then
                            SelectDGVRow(frmDeviceList.dgvMain, deviceList.MACAddress, frmDeviceList.dgvMain_MACAddress.Index, deviceList.InstanceNumber, frmDeviceList.dgvMain_InstanceNumber.Index)
                        Else
                            SelectDGVRow(frmDeviceList.dgvMain, deviceList.MACAddress, frmDeviceList.dgvMain_MACAddress.Index)
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

    End Sub

    ''' <summary>
    ''' Selects the first row whose cell at columnIndex converts through GetUInt to columnValue,
    ''' clearing the earlier selection first. Empty or non-numeric cells convert to 0, so a
    ''' columnValue of 0 can match such rows.
    ''' </summary>
    Friend Sub SelectDGVRow(ByRef dgv As DataGridView, ByVal columnValue As UInteger, ByVal columnIndex As Integer)
    Try
        If dgv IsNot Nothing Then
            For Each dgvRow As DataGridViewRow In dgv.Rows
                If GetUInt(dgvRow.Cells(columnIndex).Value) = columnValue Then
                    dgv.ClearSelection()
                    dgvRow.Selected = True
                    ' CurrentCell may only be set to a visible cell, so column 1 is used when
                    ' column 0 is hidden. Setting CurrentCell also scrolls the row into view.
                    If dgvRow.Cells(0).Visible Then
                        dgv.CurrentCell = dgvRow.Cells(0)
                    Else
                        dgv.CurrentCell = dgvRow.Cells(1)
                    End If
                    Exit For
                End If
            Next

        End If
        ' The grid takes the focus so that the new selection is shown as the active one.
        dgv.Select()
    Catch ex As Exception
        ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
    End Try
    End Sub

    ''' <summary>
    ''' Two-key version for BACnet/IP: a row matches only when its UInteger key and its ULong key
    ''' both equal the given values. The And operator evaluates both conversions for each row it
    ''' examines.
    ''' </summary>
    Friend Sub SelectDGVRow(ByRef dgv As DataGridView, ByVal columnValue1 As UInteger, ByVal columnIndex1 As Integer, ByVal columnValue2 As ULong, ByVal columnIndex2 As Integer)
    Try
        If dgv IsNot Nothing Then
            For Each dgvRow As DataGridViewRow In dgv.Rows
                If GetUInt(dgvRow.Cells(columnIndex1).Value) = columnValue1 And GetULng(dgvRow.Cells(columnIndex2).Value) = columnValue2 Then
                    dgv.ClearSelection()
                    dgvRow.Selected = True

                    If dgvRow.Cells(0).Visible Then
                        dgv.CurrentCell = dgvRow.Cells(0)
                    Else
                        dgv.CurrentCell = dgvRow.Cells(1)
                    End If

                    Exit For
                End If
            Next

        End If
        dgv.Select()

    Catch ex As Exception
        ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
    End Try
    End Sub

    ''' <summary>
    ''' Finds the selected device-list row that a command-status row refers to. On BACnet/IP the
    ''' instance number is looked up first in Orig_InstNumber and, only if that finds nothing, in
    ''' the current InstanceNumber, so a row whose InstanceNumber was changed still matches through
    ''' its original number. Other buses match by MAC address. An instance number or MAC address of
    ''' 0 returns Nothing without any lookup.
    ''' </summary>
    Friend Function GetDeviceListRow(ByVal communicationBusType As EnuComunicationBusType, ByRef deviceList As Utils_DS.DeviceListDataTable, ByRef commandStatusRow As DataSet_Info.dtCommandStatusRow) As Utils_DS.DeviceListRow
        Dim functreturnvalue As Utils_DS.DeviceListRow = Nothing
        Try
            If communicationBusType = EnuComunicationBusType.BACnet_IP Then
                Dim instancenumber As UInteger = commandStatusRow.InstanceNumber
                If instancenumber > CULng(0) Then
                    ' The filter uses DataTable expression syntax. The values are numeric, so they
                    ' are joined in without quotes, and First takes the earliest match when
                    ' several selected rows share the number.
                    Dim selectedRows() As DataRow = deviceList.Select("Orig_InstNumber = " & instancenumber.ToString & " AND Selected = true")
                    If selectedRows IsNot Nothing Then
                        If selectedRows.Count > 0 Then
                            functreturnvalue = DirectCast(selectedRows.First, Utils_DS.DeviceListRow)
                        End If
                    End If
                    If functreturnvalue Is Nothing Then
                        selectedRows = deviceList.Select("InstanceNumber = " & instancenumber.ToString & " AND Selected = true")
                        If selectedRows IsNot Nothing Then
                            If selectedRows.Count > 0 Then
                                functreturnvalue = DirectCast(selectedRows.First, Utils_DS.DeviceListRow)
                            End If
                        End If
                    End If
                End If
            Else
                Dim macAddress As Byte = GetByte(commandStatusRow.MacAddress)
                If macAddress > CByte(0) Then
                    Dim selectedRows() As DataRow = deviceList.Select("MACAddress = " & macAddress.ToString & " AND Selected = true")
                    If selectedRows IsNot Nothing Then
                        If selectedRows.Count > 0 Then
                            functreturnvalue = DirectCast(selectedRows.First, Utils_DS.DeviceListRow)
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            functreturnvalue = Nothing
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functreturnvalue
    End Function

    ''' <summary>
    ''' Finds the selected device-list row for a device plan. A DeviceFragment containing "i." is
    ''' read as a BACnet instance, so "i.1234" gives instance 1234, matched together with the plan's
    ''' controller number, first against Orig_InstNumber and then against InstanceNumber. Any other
    ''' fragment is read as a MAC address through GetByte, so a fragment that is not a whole number
    ''' from 0 to 255 becomes MAC address 0.
    ''' </summary>
    Friend Function GetDeviceListRow(ByRef deviceList As Utils_DS.DeviceListDataTable, ByRef devicePlan As DevicePlan) As Utils_DS.DeviceListRow
        Dim functreturnvalue As Utils_DS.DeviceListRow = Nothing
        Try
            If deviceList IsNot Nothing Then
                If devicePlan IsNot Nothing Then
                    If InStr(devicePlan.Device.DeviceFragment, "i.") > 0 Then

                        Dim controllerNumber As UInteger = GetUInt(devicePlan.DeviceInformation.ControllerNumber)
                        ' Replace removes every "i." in the fragment. The remainder must be
                        ' numeric, or GetUInt returns 0.
                        Dim InstanceNumber As UInteger = GetUInt(Replace(devicePlan.Device.DeviceFragment, "i.", ""))
                        Dim selectedRows() As DataRow = deviceList.Select("ControllerNumber = " & controllerNumber.ToString & " AND Orig_InstNumber = " & InstanceNumber.ToString & " AND Selected = true")
                        If selectedRows IsNot Nothing Then
                            If selectedRows.Count > 0 Then
                                functreturnvalue = DirectCast(selectedRows.First, Utils_DS.DeviceListRow)
                            End If
                        End If
                        If functreturnvalue Is Nothing Then
                            selectedRows = deviceList.Select("ControllerNumber = " & controllerNumber.ToString & " AND InstanceNumber = " & InstanceNumber.ToString & " AND Selected = true")
                            If selectedRows IsNot Nothing Then
                                If selectedRows.Count > 0 Then
                                    functreturnvalue = DirectCast(selectedRows.First, Utils_DS.DeviceListRow)
                                End If
                            End If
                        End If

                    Else
                        Dim macAddress As Byte = GetByte(devicePlan.Device.DeviceFragment)
                        Dim selectedRows() As DataRow = deviceList.Select("MACAddress = " & macAddress.ToString & " AND Selected = true")
                        If selectedRows IsNot Nothing Then
                            If selectedRows.Count > 0 Then
                                functreturnvalue = DirectCast(selectedRows.First, Utils_DS.DeviceListRow)
                            End If
                        End If

                    End If
                End If
            End If

        Catch ex As Exception
            functreturnvalue = Nothing
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functreturnvalue
    End Function

    ''' <summary>
    ''' Makes sure a DataGridViewComboBoxColumn can display errorNumber. A combo cell whose value is
    ''' missing from its DataSource makes the grid raise DataError, so an (EnumID, message) row is
    ''' added when the filter finds no row for the code. A second call with the same code adds
    ''' nothing. The DataSource must be a DataTable whose first two columns take the ID and the
    ''' message.
    ''' </summary>
    Friend Sub CheckDummyErrorEnumInDatagridColumn(ByRef dgv As DataGridView, ByVal columnName As String, ByVal errorNumber As Integer, ByVal errorMessage As String)
        Try
            Dim column As DataGridViewComboBoxColumn = DirectCast(dgv.Columns(columnName), DataGridViewComboBoxColumn)
            If column IsNot Nothing Then
                Dim dt As DataTable = DirectCast(column.DataSource, DataTable)
                If dt IsNot Nothing Then
                    ' The filtered DataView is used only to test whether the code already exists;
                    ' its sort order plays no part.
                    Dim dv As New DataView(dt, "EnumID = " & errorNumber.ToString, "EnumID", DataViewRowState.CurrentRows)
                    If dv IsNot Nothing AndAlso dv.Count > 0 Then
                        'Already included
                    Else
                        Dim row As DataRow = dt.Rows.Add(errorNumber, errorMessage)
                    End If
                End If
            End If

        Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the index of a named column, or -1 when the name is not in the grid or dgv is
    ''' Nothing. In both cases the lookup throws and the Catch returns -1 without calling ErrHnd.
    ''' </summary>
    Friend Function GetColumnIndex(ByVal dgv As DataGridView, ByVal columnName As String) As Integer
        Try
            Return dgv.Columns(columnName).Index
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Colours one cell. The column is found by name, ignoring case, and the row by comparing
    ''' GetUInt of the cell at columnIndex with columnIndexValue, so only the first matching row
    ''' changes. errorText and tag are applied only when given, so leaving them out keeps the cell's
    ''' current ErrorText and Tag.
    ''' </summary>
    Friend Sub SetDGVCellBackcolor(ByRef dgv As DataGridView, ByVal columnIndexValue As UInteger, ByVal columnIndex As Integer, ByVal cellColumnName As String, ByVal backColor As Color, Optional ByVal errorText As String = "", Optional ByVal tag As Object = Nothing)
    Try
        Dim findColumn As Boolean = False
        If dgv IsNot Nothing Then
            Dim fondstIndex As Integer = -1
            For Each column As DataGridViewColumn In dgv.Columns
                If column.Name.ToUpper = cellColumnName.ToUpper Then
                    fondstIndex = column.Index
                    findColumn = True
                    Exit For
                End If
            Next

            If findColumn Then
                Dim findRow As Boolean = False
                Dim fondstRowIndex As Integer = -1
                For Each row As DataGridViewRow In dgv.Rows
                    If GetUInt(row.Cells(columnIndex).Value) = columnIndexValue Then
                        fondstRowIndex = row.Index
                        findRow = True
                        Exit For
                    End If
                Next

                If findRow Then
                    dgv.Rows(fondstRowIndex).Cells(fondstIndex).Style.BackColor = backColor
                    If Not String.IsNullOrEmpty(errorText) Then
                        dgv.Rows(fondstRowIndex).Cells(fondstIndex).ErrorText = errorText
                    End If
                    If tag IsNot Nothing Then
                        dgv.Rows(fondstRowIndex).Cells(fondstIndex).Tag = tag
                    End If
                End If
            End If

        End If
        dgv.Select()

    Catch ex As Exception
        ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
    End Try
    End Sub

    ''' <summary>
    ''' Resets each device row to its starting values: process status 0, empty action and download
    ''' texts, controller info not yet read, and attempt counter 1. AcceptChanges then commits these
    ''' values, so the rows no longer report the resets as pending changes.
    ''' </summary>
    Friend Sub ResetDeviceList(ByRef dtDeviceList As Utils_DS.DeviceListDataTable)
        Try
            If dtDeviceList IsNot Nothing Then
                For Each deviceListrow As Utils_DS.DeviceListRow In dtDeviceList
                    With deviceListrow
                        .ProcessStatus = 0
                        .LoadActionDisplay = ""
                        .LoadActionString = ""
                        .DownloadStatus = ""
                        .ControllerInfoRetrieved = False
                        .Attempt = 1
                    End With
                Next
                dtDeviceList.AcceptChanges()
            End If

        Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the Boolean cell in ColumnIndex for each selected row of that column, so several rows
    ''' can be ticked at once; cells selected in other columns are ignored. In the
    ''' "dgvMain_Selected" column, outside TransferToDevice mode, a row changes only when its status
    ''' text contains "operational" in any case. Depending on the column, the IP cells are shaded or
    ''' the controller's load operations are rebuilt.
    ''' </summary>
    Friend Sub CheckDGVSelectedCell(ByRef dgv As DataGridView, ByVal blnAction As Boolean, ByVal ColumnIndex As Integer, _
                            Optional ByVal IPAddressName As String = "dgvMain_IPAddress", _
                            Optional ByVal IPMaskName As String = "dgvMain_IPMask", _
                            Optional ByVal IPRouterName As String = "dgvMain_IPRouter", _
                            Optional ByVal ForceBootDownloadColumnName As String = "dgvMain_ForceBootDownload", _
                            Optional ByVal ForceMainDownloadColumnName As String = "dgvMain_ForceMainDownload", _
                            Optional ByRef utils_DeviceList As Utils_DS.DeviceListDataTable = Nothing)
        Try
            If dgv IsNot Nothing Then
                If dgv.SelectedCells.Count > 0 Then
                    Dim selectedRowIndexes As New List(Of Integer)
                    For Each cell As DataGridViewCell In dgv.SelectedCells
                        If cell.ColumnIndex = ColumnIndex Then
                            selectedRowIndexes.Add(cell.RowIndex)
                        End If
                    Next

                    For Each rowIndex As Integer In selectedRowIndexes
                        If dgv.Columns(ColumnIndex).Name = "dgvMain_Selected" Then
                            If p_ToolMode = EnuToolMode.TransferToDevice Then
                                dgv.Rows(rowIndex).Cells(ColumnIndex).Value = blnAction
                            Else
                                If GetStr(dgv.Rows(rowIndex).Cells("dgvMain_Status").Value, "").ToLower.Contains("operational") Then
                                    dgv.Rows(rowIndex).Cells(ColumnIndex).Value = blnAction
                                End If
                            End If
                        Else
                            dgv.Rows(rowIndex).Cells(ColumnIndex).Value = blnAction
                        End If
                        ' Switching DHCP on (blnAction True) shades the IP address, mask and
                        ' router cells with COLOR_DGV_CELL_DISABLED, and switching it off restores
                        ' white. IsIPControllerUpdateNeeded ignores these three fields while DHCP
                        ' is on.
                        Select Case dgv.Columns(ColumnIndex).Name
                            Case "dgvMain_DHCPEnabled"
                                Dim backColor As Color = Color.White
                                If blnAction Then
                                    backColor = COLOR_DGV_CELL_DISABLED
                                End If
                                dgv.Rows(rowIndex).Cells(IPAddressName).Style.BackColor = backColor
                                dgv.Rows(rowIndex).Cells(IPMaskName).Style.BackColor = backColor
                                dgv.Rows(rowIndex).Cells(IPRouterName).Style.BackColor = backColor
                            ' Ticking a force-download column rebuilds the row's load plan.
                            ' CommitEdit first pushes the pending cell value into the bound row.
                            ' Operation 0 with DownloadBootCode is used for the boot column, and
                            ' operation 1 with DownloadMainCode for the main column.
                            Case ForceBootDownloadColumnName, ForceMainDownloadColumnName
                                Try
                                    dgv.CommitEdit(DataGridViewDataErrorContexts.Commit)

                                    Dim operationID As Integer = If(dgv.Columns(ColumnIndex).Name = ForceBootDownloadColumnName, 0, 1)
                                    Dim operationType As EnuOperationType = If(dgv.Columns(ColumnIndex).Name = ForceBootDownloadColumnName, EnuOperationType.DownloadBootCode, EnuOperationType.DownloadMainCode)
                                    Dim operationSelected As Boolean = GetBln(dgv.Rows(rowIndex).Cells(ColumnIndex).Value)

                                    ' pobjControllerInfo is one shared object reused for every
                                    ' row. It is therefore loaded from the row first, then its
                                    ' load operation, action string and action display are
                                    ' updated, and the result is written back to the row before
                                    ' the next row is handled. The row's table is then merged into
                                    ' utils_DeviceList and committed.
                                    Dim dtRow As DataRow = DirectCast(dgv.Rows(rowIndex).DataBoundItem, DataRowView).Row
                                    If dtRow IsNot Nothing Then
                                        Dim drDeviceList As Utils_DS.DeviceListRow = DirectCast(dtRow, Utils_DS.DeviceListRow)
                                        pobjControllerInfo.UpdateFromDatarow(drDeviceList)

                                        pobjControllerInfo.InserUpdateLoadOperationDT(operationID, "", "Not Started", operationType, operationSelected)
                                        pobjControllerInfo.UpdateLoadActionString()
                                        pobjControllerInfo.UpdateLoadActionDisplay()
                                        pobjControllerInfo.UpdateToDatarow(drDeviceList)
                                        utils_DeviceList.Merge(drDeviceList.Table)
                                        utils_DeviceList.AcceptChanges()
                                    End If

                                Catch exDL As Exception
                                End Try

                        End Select
                    Next
                    ' EndEdit closes any cell edit left open by the loop, so the new values are
                    ' committed to the grid.
                    dgv.EndEdit()
                End If
            End If

        Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Whole-column version of CheckDGVSelectedCell: applies blnAction to the column in every row,
    ''' with the same "operational" rule for "dgvMain_Selected" outside TransferToDevice and the
    ''' same load-plan rebuild for the force-download columns, but without the DHCP shading. An
    ''' out-of-range ColumnIndex does nothing.
    ''' </summary>
    Friend Sub CheckDGVAllCell(ByRef dgv As DataGridView, ByVal blnAction As Boolean, ByVal ColumnIndex As Integer, _
        Optional ByVal ForceBootDownloadColumnName As String = "dgvMain_ForceBootDownload", _
        Optional ByVal ForceMainDownloadColumnName As String = "dgvMain_ForceMainDownload", _
        Optional ByRef utils_DeviceList As Utils_DS.DeviceListDataTable = Nothing)
    Try
        If dgv IsNot Nothing Then
            If ColumnIndex >= 0 And ColumnIndex < dgv.Columns.Count Then
                For Each dgvRow As DataGridViewRow In dgv.Rows
                    If dgv.Columns(ColumnIndex).Name = "dgvMain_Selected" Then
                        If p_ToolMode = EnuToolMode.TransferToDevice Then
                            dgvRow.Cells(ColumnIndex).Value = blnAction
                        Else
                            If GetStr(dgvRow.Cells("dgvMain_Status").Value, "").ToLower.Contains("operational") Then
                                dgvRow.Cells(ColumnIndex).Value = blnAction
                            End If
                        End If
                    Else
                        dgvRow.Cells(ColumnIndex).Value = blnAction
                    End If
                    ' Force-download columns are recognised by the names passed in, which default
                    ' to the main grid's column names.
                    If dgv.Columns(ColumnIndex).Name = ForceBootDownloadColumnName Or dgv.Columns(ColumnIndex).Name = ForceMainDownloadColumnName Then
                        Try
                            dgv.CommitEdit(DataGridViewDataErrorContexts.Commit)

                            Dim operationID As Integer = If(dgv.Columns(ColumnIndex).Name = ForceBootDownloadColumnName, 0, 1)
                            Dim operationType As EnuOperationType = If(dgv.Columns(ColumnIndex).Name = ForceBootDownloadColumnName, EnuOperationType.DownloadBootCode, EnuOperationType.DownloadMainCode)
                            Dim operationSelected As Boolean = GetBln(dgvRow.Cells(ColumnIndex).Value)

                            ' Same load, update and write-back order on the shared
                            ' pobjControllerInfo as in CheckDGVSelectedCell. The inner Catch drops
                            ' a single row's failure so the loop continues with the next row.
                            Dim dtRow As DataRow = DirectCast(dgvRow.DataBoundItem, DataRowView).Row
                            If dtRow IsNot Nothing Then
                                Dim drDeviceList As Utils_DS.DeviceListRow = DirectCast(dtRow, Utils_DS.DeviceListRow)
                                pobjControllerInfo.UpdateFromDatarow(drDeviceList)

                                pobjControllerInfo.InserUpdateLoadOperationDT(operationID, "", "Not Started", operationType, operationSelected)
                                pobjControllerInfo.UpdateLoadActionString()
                                pobjControllerInfo.UpdateLoadActionDisplay()

                                pobjControllerInfo.UpdateToDatarow(drDeviceList)
                                utils_DeviceList.Merge(drDeviceList.Table)
                                utils_DeviceList.AcceptChanges()
                            End If

                        Catch exDL As Exception
                        End Try
                    End If
                Next
                dgv.EndEdit()
            End If
        End If

    Catch ex As Exception
        ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
    End Try
    End Sub

    ''' <summary>
    ''' Copies oValue into each selected cell of columnIndex and clears any error marker that
    ''' SetDatagridViewCellWError left on it. Cells selected in other columns are skipped.
    ''' </summary>
    Friend Sub ApplyDGVSelectedCell(ByRef dgv As DataGridView, ByVal oValue As Object, ByVal columnIndex As Integer)
        Try
            If dgv IsNot Nothing Then
                If dgv.SelectedCells.Count > 0 Then
                    For Each cell As DataGridViewCell In dgv.SelectedCells
                        If cell.ColumnIndex = columnIndex Then
                            cell.Value = oValue
                            ClearDatagridViewCellWError(cell)
                        End If
                    Next
                    dgv.EndEdit()
                End If
            End If
        Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes oValue into the column for every row. Unlike ApplyDGVSelectedCell, error markers on
    ''' the cells are left in place.
    ''' </summary>
    Friend Sub ApplyDGVAllCell(ByRef dgv As DataGridView, ByVal oValue As Object, ByVal ColumnIndex As Integer)
    Try
        If dgv IsNot Nothing Then
            If ColumnIndex >= 0 And ColumnIndex < dgv.Columns.Count Then
                For Each dgvRow As DataGridViewRow In dgv.Rows
                    dgvRow.Cells(ColumnIndex).Value = oValue
                Next
                dgv.EndEdit()
            End If
        End If
    Catch ex As Exception
        ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
    End Try
    End Sub

    ''' <summary>
    ''' Overload that writes blnAction straight into the bound data rows instead of the grid cells.
    ''' The grid column's DataPropertyName names the table column, and each changed row's table is
    ''' merged into dt. No "operational" check or load-plan rebuild happens here.
    ''' </summary>
    Friend Sub CheckDGVSelectedCell(ByRef dgv As DataGridView, ByVal blnAction As Boolean, ByVal ColumnIndex As Integer, ByRef dt As Utils_DS.DeviceListDataTable)
    Try
        Dim drDeviceList As Utils_DS.DeviceListRow = Nothing
        If dgv IsNot Nothing Then
            If dgv.SelectedCells.Count > 0 Then

                Dim dtRow As System.Data.DataRow = Nothing
                Dim selectedRowIndex As Integer = -1
                Dim modifiedColumndataPropertyName As String = dgv.Columns(ColumnIndex).DataPropertyName
                For Each cell As DataGridViewCell In dgv.SelectedCells
                    If cell.ColumnIndex = ColumnIndex Then
                        selectedRowIndex = cell.RowIndex
                        dtRow = DirectCast(dgv.Rows(selectedRowIndex).DataBoundItem, DataRowView).Row
                        If dtRow IsNot Nothing Then
                            drDeviceList = DirectCast(dtRow, Utils_DS.DeviceListRow)
                        End If

                        If drDeviceList IsNot Nothing Then
                            ' Merge is called once for each matching selected cell, each time with
                            ' the whole table of that row.
                            drDeviceList(dt.Columns(modifiedColumndataPropertyName)) = blnAction
                            dt.Merge(drDeviceList.Table)
                        End If
                    End If
                Next

            End If
        End If
    Catch ex As Exception
        ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
    End Try
    End Sub

    ''' <summary>
    ''' Whole-grid form of the previous overload. Each bound row gets blnAction in the column named
    ''' by the grid column's DataPropertyName, and its table is then merged into dt.
    ''' </summary>
    Friend Sub CheckDGVAllCell(ByRef dgv As DataGridView, ByVal blnAction As Boolean, ByVal ColumnIndex As Integer, ByRef dt As Utils_DS.DeviceListDataTable)
    Try
        Dim drDeviceList As Utils_DS.DeviceListRow = Nothing
        If dgv IsNot Nothing Then
            Dim dtRow As System.Data.DataRow = Nothing

            Dim modifiedColumndataPropertyName As String = dgv.Columns(ColumnIndex).DataPropertyName
            For Each dgvRow As DataGridViewRow In dgv.Rows
                dtRow = DirectCast(dgvRow.DataBoundItem, DataRowView).Row
                If dtRow IsNot Nothing Then
                    drDeviceList = DirectCast(dtRow, Utils_DS.DeviceListRow)
                End If

                If drDeviceList IsNot Nothing Then
                    drDeviceList(dt.Columns(modifiedColumndataPropertyName)) = blnAction
                    dt.Merge(drDeviceList.Table)
                End If
            Next
        End If
    Catch ex As Exception
        ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
    End Try
    End Sub

    ''' <summary>
    ''' Returns True when Value holds anything other than ASCII letters, digits and hyphens, so
    ''' "AB-12" gives False and "AB_12" or "A B" gives True. An empty string matches the pattern and
    ''' gives False. Nothing makes IsMatch throw, and after ErrHnd the function also returns False.
    ''' </summary>
    Friend Function ContainSpecialCharacter(ByVal Value As String) As Boolean
        Try
            Dim regex As New Regex("^[a-zA-Z0-9\-]*$")
            Return Not regex.IsMatch(Value)
        Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Validates a grid cell's number against the range of its type, narrowed by the optional
    ''' MinValue and MaxValue. Returns 0 when the value is valid or Nothing, and the error marker is
    ''' then cleared. Returns -1102 for non-numeric text, and -999 when the value is out of range or
    ''' the check throws. Failures mark the cell through SetDatagridViewCellWError. Type names match
    ''' case-insensitively, and an unknown name skips the range check and returns 0.
    ''' </summary>
    Friend Function ValidateNumericDGVCell(ByRef DatagridViewCell As DataGridViewCell, ByVal DataTypeName As String, Optional ByVal MinValue As Object = Nothing, Optional ByVal MaxValue As Object = Nothing) As Integer
        Dim functReturnValue As Integer = 0
        Try
            If Not DatagridViewCell.Value Is Nothing Then
                Dim sVal As String = DatagridViewCell.Value.ToString
                If Not IsNumeric(sVal) Then
                    SetDatagridViewCellWError(DatagridViewCell, "This value MUST BE NUMERIC!")
                    functReturnValue = -1102
                Else
                    Select Case DataTypeName.ToUpper
                        Case "BYTE", "INTEGER", "UINTEGER", "LONG", "ULONG", _
                             "INT16", "UINT16", "INT32", "UINT32", "INT64", "UINT64"
                            ' Integer types parse the text with Long.Parse, so numeric text with a
                            ' fraction such as "1.5" throws here and the Catch returns -999.
                            Dim lVal As Long = Long.Parse(sVal)
                            Dim lMin As Long = 0
                            Dim uMax As ULong = 0
                            Select Case DataTypeName.ToUpper
                                Case "BYTE"
                                    lMin = 0
                                    ' MinValue can only raise the type's floor, never lower it.
                                    ' MaxValue can only lower the ceiling and counts only when it
                                    ' exceeds the effective minimum. For BYTE with MinValue 10 and
                                    ' MaxValue 100 the range is 10 to 100, while MaxValue 5 would
                                    ' leave the ceiling at 255.
                                    If MinValue IsNot Nothing Then
                                        If IsNumeric(MinValue) Then
                                            If GetLng(MinValue) > lMin Then
                                                lMin = GetLng(MinValue)
                                            End If
                                        End If
                                    End If
                                    uMax = 255
                                    If MaxValue IsNot Nothing Then
                                        If IsNumeric(MaxValue) Then
                                            If GetULng(MaxValue) > CDec(lMin) Then
                                                If GetULng(MaxValue) < uMax Then
                                                    uMax = GetULng(MaxValue)
                                                End If
                                            End If
                                        End If
                                    End If

                                Case "INT16"
                                    lMin = -32768
                                    If MinValue IsNot Nothing Then
                                        If IsNumeric(MinValue) Then
                                            If GetLng(MinValue) > lMin Then
                                                lMin = GetLng(MinValue)
                                            End If
                                        End If
                                    End If
                                    uMax = 32767
                                    If MaxValue IsNot Nothing Then
                                        If IsNumeric(MaxValue) Then
                                            If GetULng(MaxValue) > CDec(lMin) Then
                                                If GetULng(MaxValue) < uMax Then
                                                    uMax = GetULng(MaxValue)
                                                End If
                                            End If
                                        End If
                                    End If

                                Case "UINT16"
                                    lMin = 0
                                    If MinValue IsNot Nothing Then
                                        If IsNumeric(MinValue) Then
                                            If GetLng(MinValue) > lMin Then
                                                lMin = GetLng(MinValue)
                                            End If
                                        End If
                                    End If
                                    uMax = 65535
                                    If MaxValue IsNot Nothing Then
                                        If IsNumeric(MaxValue) Then
                                            If GetULng(MaxValue) > CDec(lMin) Then
                                                If GetULng(MaxValue) < uMax Then
                                                    uMax = GetULng(MaxValue)
                                                End If
                                            End If
                                        End If
                                    End If

                                Case "INTEGER", "INT32"
                                    lMin = -2147483648
                                    If MinValue IsNot Nothing Then
                                        If IsNumeric(MinValue) Then
                                            If GetLng(MinValue) > lMin Then
                                                lMin = GetLng(MinValue)
                                            End If
                                        End If
                                    End If
                                    uMax = 2147483647
                                    If MaxValue IsNot Nothing Then
                                        If IsNumeric(MaxValue) Then
                                            If GetULng(MaxValue) > CDec(lMin) Then
                                                If GetULng(MaxValue) < uMax Then
                                                    uMax = GetULng(MaxValue)
                                                End If
                                            End If
                                        End If
                                    End If

                                Case "UINTEGER", "UINT32"
                                    lMin = 0
                                    If MinValue IsNot Nothing Then
                                        If IsNumeric(MinValue) Then
                                            If GetLng(MinValue) > lMin Then
                                                lMin = GetLng(MinValue)
                                            End If
                                        End If
                                    End If
                                    uMax = 4294967295
                                    If MaxValue IsNot Nothing Then
                                        If IsNumeric(MaxValue) Then
                                            If GetULng(MaxValue) > CDec(lMin) Then
                                                If GetULng(MaxValue) < uMax Then
                                                    uMax = GetULng(MaxValue)
                                                End If
                                            End If
                                        End If
                                    End If

                                Case "LONG", "INT64"
                                    lMin = Long.MinValue
                                    If MinValue IsNot Nothing Then
                                        If IsNumeric(MinValue) Then
                                            If GetLng(MinValue) > lMin Then
                                                lMin = GetLng(MinValue)
                                            End If
                                        End If
                                    End If
                                    uMax = 9223372036854775807
                                    If MaxValue IsNot Nothing Then
                                        If IsNumeric(MaxValue) Then
                                            If GetULng(MaxValue) > CDec(lMin) Then
                                                If GetULng(MaxValue) < uMax Then
                                                    uMax = GetULng(MaxValue)
                                                End If
                                            End If
                                        End If
                                    End If

                                Case "ULONG", "UINT64"
                                    lMin = 0
                                    If MinValue IsNot Nothing Then
                                        If IsNumeric(MinValue) Then
                                            If GetLng(MinValue) > lMin Then
                                                lMin = GetLng(MinValue)
                                            End If
                                        End If
                                    End If
                                    uMax = ULong.MaxValue
                                    If MaxValue IsNot Nothing Then
                                        If IsNumeric(MaxValue) Then
                                            If GetULng(MaxValue) > CDec(lMin) Then
                                                If GetULng(MaxValue) < uMax Then
                                                    uMax = GetULng(MaxValue)
                                                End If
                                            End If
                                        End If
                                    End If

                            End Select

                            ' The message shows the derived bounds. With the BYTE example above, a
                            ' value of 150 produces "This value MUST BE >10 AND <=100!".
                            If lVal < lMin Or lVal > uMax Then
                                SetDatagridViewCellWError(DatagridViewCell, "This value MUST BE >" & lMin.ToString & " AND <=" & uMax.ToString & "!")
                                functReturnValue = -999
                            End If

                        Case "SINGLE", "DOUBLE"
                            ' Val reads the leading number with a period as the decimal separator
                            ' whatever the current culture, so "2.5" gives 2.5.
                            Dim lVal As Double = Val(sVal)
                            Dim lMin As Double = 0
                            Dim lMax As Double = 0
                            Select Case DataTypeName.ToUpper
                                Case "SINGLE"
                                    ' The SINGLE limits are Single.MaxValue written as a Double.
                                    ' MinValue and MaxValue go through GetSng here without the
                                    ' IsNumeric check used by the other types, and GetSng yields 0
                                    ' for text it cannot read.
                                    lMin = -3.4028234663852886E+38
                                    If MinValue IsNot Nothing Then
                                        If GetSng(MinValue) > lMin Then
                                            lMin = GetSng(MinValue)
                                        End If
                                    End If
                                    lMax = 3.4028234663852886E+38
                                    If MaxValue IsNot Nothing Then
                                        If GetSng(MaxValue) < lMax Then
                                            lMax = GetSng(MaxValue)
                                        End If
                                    End If

                                Case "DOUBLE"

                                    lMin = Double.MinValue
                                    If MinValue IsNot Nothing Then
                                        If IsNumeric(MinValue) Then
                                            If GetDbl(MinValue) > lMin Then
                                                lMin = GetDbl(MinValue)
                                            End If
                                        End If
                                    End If
                                    lMax = Double.MaxValue
                                    If MaxValue IsNot Nothing Then
                                        If IsNumeric(MaxValue) Then
                                            If GetDbl(MaxValue) < lMax Then
                                                lMax = GetDbl(MaxValue)
                                            End If
                                        End If
                                    End If

                            End Select

                            If lVal < lMin Or lVal > lMax Then
                                SetDatagridViewCellWError(DatagridViewCell, "This value MUST BE >" & lMin.ToString & " AND <=" & lMax.ToString & "!")
                                functReturnValue = -999
                            End If

                    End Select
                End If
            End If

            ' Clearing only on success keeps the yellow marker and error text set above. A Nothing
            ' value also reaches this point with 0 and clears any earlier error.
            If functReturnValue = 0 Then
                ClearDatagridViewCellWError(DatagridViewCell)
            End If

        Catch ex As Exception
            functReturnValue = -999
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functReturnValue
    End Function

    ''' <summary>
    ''' Checks that a combo cell holds a numeric EnumID that is present in the column's DataSource
    ''' table. Returns 0 when the value is Nothing, negative or listed, and -1102 for non-numeric
    ''' text. Returns -999 when the ID is not listed, or when the column is not a
    ''' DataGridViewComboBoxColumn and the DirectCast throws. CheckDummyErrorEnumInDatagridColumn
    ''' can add an error code to the list so that it passes here.
    ''' </summary>
    Friend Function ValidateEnumDGVCell(ByRef DatagridViewCell As DataGridViewCell, ByRef dgv As DataGridView) As Integer
        Dim functReturnValue As Integer = 0
        Try
            If Not DatagridViewCell.Value Is Nothing Then
                Dim sVal As String = DatagridViewCell.Value.ToString
                If Not IsNumeric(sVal) Then
                    SetDatagridViewCellWError(DatagridViewCell, "This value MUST BE NUMERIC!")
                    functReturnValue = -1102
                Else
                    Dim lVal As Integer = GetInt(sVal)
                    If lVal >= 0 Then
                        Dim column As DataGridViewColumn = dgv.Columns(DatagridViewCell.ColumnIndex)

                        If column IsNot Nothing Then
                            Dim comboColumn As DataGridViewComboBoxColumn = DirectCast(column, DataGridViewComboBoxColumn)
                            If comboColumn IsNot Nothing Then
                                Dim dt As DataTable = DirectCast(comboColumn.DataSource, DataTable)
                                Dim dv As New DataView(dt, "EnumID =" & lVal.ToString, "EnumID", DataViewRowState.CurrentRows)
                                If dv IsNot Nothing AndAlso dv.Count > 0 Then
                                    'Already included
                                Else
                                    SetDatagridViewCellWError(DatagridViewCell, "The Enum ID value of this cell (" & lVal.ToString & ") is NOT ALLOWED!")
                                    functReturnValue = -999
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            If functReturnValue = 0 Then
                ClearDatagridViewCellWError(DatagridViewCell)
            End If

        Catch ex As Exception
            functReturnValue = -999
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functReturnValue
    End Function

#Region "Validate fields"

    ''' <summary>
    ''' Shorthand for ValidateNumericTextBox with the type name from GetType(Byte).Name, which gives
    ''' the range 0 to 255 with no extra bounds.
    ''' </summary>
    Friend Function ValidateByteTextBox(ByRef TextBox As TextBox, ByRef ErrorProvider As ErrorProvider) As Integer
        Try
            Return ValidateNumericTextBox(TextBox, ErrorProvider, GetType(Byte).Name, Nothing, Nothing)
        Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
            Return -999
        End Try
    End Function

    ''' <summary>
    ''' TextBox counterpart of ValidateNumericDGVCell, with the same return codes (0, -1102, -999)
    ''' and type names. Errors are shown through the ErrorProvider icon and a yellow back colour.
    ''' Success clears the provider text and restores SystemColors.Window.
    ''' </summary>
    Friend Function ValidateNumericTextBox(ByRef TextBox As TextBox, ByRef ErrorProvider As ErrorProvider, _
                                           ByVal DataTypeName As String, Optional ByVal MinValue As Object = Nothing, _
                                           Optional ByVal MaxValue As Object = Nothing) As Integer
        Dim functReturnValue As Integer = 0
        Try
            If Not IsNumeric(TextBox.Text) Then
                ErrorProvider.SetError(TextBox, "This value MUST BE NUMERIC!")
                TextBox.BackColor = Color.Yellow
                functReturnValue = -1102
            Else
                Select Case DataTypeName.ToUpper
                    Case "BYTE", "INTEGER", "UINTEGER", "LONG", "ULONG", _
                         "INT16", "UINT16", "INT32", "UINT32", "INT64", "UINT64"
                        ' Long.Parse reads the text in the current culture. For integer type
                        ' names, numeric text with a decimal part makes it throw, and the Catch
                        ' returns -999.
                        Dim lVal As Long = Long.Parse(TextBox.Text)
                        Dim lMin As Long = 0
                        Dim uMax As ULong = 0
                        Select Case DataTypeName.ToUpper
                            Case "BYTE"
                                lMin = 0
                                ' As in the grid version, MinValue can only raise the floor and
                                ' MaxValue can only lower the ceiling, so UINT16 with MaxValue
                                ' 1000 gives the range 0 to 1000. Here neither bound is checked
                                ' with IsNumeric before use.
                                If MinValue IsNot Nothing Then
                                    If GetLng(MinValue) > lMin Then
                                        lMin = GetLng(MinValue)
                                    End If
                                End If
                                uMax = 255
                                If MaxValue IsNot Nothing Then
                                    If GetULng(MaxValue) < uMax Then
                                        uMax = GetULng(MaxValue)
                                    End If
                                End If

                            Case "INT16"
                                lMin = -32768
                                If MinValue IsNot Nothing Then
                                    If GetLng(MinValue) > lMin Then
                                        lMin = GetLng(MinValue)
                                    End If
                                End If
                                uMax = 32767
                                If MaxValue IsNot Nothing Then
                                    If GetULng(MaxValue) < uMax Then
                                        uMax = GetULng(MaxValue)
                                    End If
                                End If

                            Case "UINT16"
                                lMin = 0
                                If MinValue IsNot Nothing Then
                                    If GetLng(MinValue) > lMin Then
                                        lMin = GetLng(MinValue)
                                    End If
                                End If
                                uMax = 65535
                                If MaxValue IsNot Nothing Then
                                    If GetULng(MaxValue) < uMax Then
                                        uMax = GetULng(MaxValue)
                                    End If
                                End If

                            Case "INTEGER", "INT32"
                                lMin = -2147483648
                                If MinValue IsNot Nothing Then
                                    If GetLng(MinValue) > lMin Then
                                        lMin = GetLng(MinValue)
                                    End If
                                End If
                                uMax = 2147483647
                                If MaxValue IsNot Nothing Then
                                    If GetULng(MaxValue) < uMax Then
                                        uMax = GetULng(MaxValue)
                                    End If
                                End If

                            Case "UINTEGER", "UINT32"
                                lMin = 0
                                If MinValue IsNot Nothing Then
                                    If GetLng(MinValue) > lMin Then
                                        lMin = GetLng(MinValue)
                                    End If
                                End If
                                uMax = 4294967295
                                If MaxValue IsNot Nothing Then
                                    If GetULng(MaxValue) < uMax Then
                                        uMax = GetULng(MaxValue)
                                    End If
                                End If

                            Case "LONG", "INT64"
                                lMin = Long.MinValue
                                If MinValue IsNot Nothing Then
                                    If GetLng(MinValue) > lMin Then
                                        lMin = GetLng(MinValue)
                                    End If
                                End If
                                uMax = 9223372036854775807
                                If MaxValue IsNot Nothing Then
                                    If GetULng(MaxValue) < uMax Then
                                        uMax = GetULng(MaxValue)
                                    End If
                                End If

                            Case "ULONG", "UINT64"
                                lMin = 0
                                If MinValue IsNot Nothing Then
                                    If GetLng(MinValue) > lMin Then
                                        lMin = GetLng(MinValue)
                                    End If
                                End If
                                uMax = ULong.MaxValue
                                If MaxValue IsNot Nothing Then
                                    If GetULng(MaxValue) < uMax Then
                                        uMax = GetULng(MaxValue)
                                    End If
                                End If

                        End Select

                        If lVal < lMin Or lVal > uMax Then
                            ErrorProvider.SetError(TextBox, "This value MUST BE >" & lMin.ToString & " AND <=" & uMax.ToString & "!")
                            TextBox.BackColor = Color.Yellow
                            functReturnValue = -999
                        End If

                    Case "SINGLE", "DOUBLE"
                        Dim lVal As Double = Val(TextBox.Text)
                        Dim lMin As Double = 0
                        Dim lMax As Double = 0
                        Select Case DataTypeName.ToUpper
                            Case "SINGLE"
                                lMin = -3.4028234663852886E+38
                                If MinValue IsNot Nothing Then
                                    If GetSng(MinValue) > lMin Then
                                        lMin = GetSng(MinValue)
                                    End If
                                End If
                                lMax = 3.4028234663852886E+38
                                If MaxValue IsNot Nothing Then
                                    If GetSng(MaxValue) < lMax Then
                                        lMax = GetSng(MaxValue)
                                    End If
                                End If

                            Case "DOUBLE"
                                lMin = Double.MinValue
                                If MinValue IsNot Nothing Then
                                    If GetDbl(MinValue) > lMin Then
                                        lMin = GetDbl(MinValue)
                                    End If
                                End If
                                lMax = Double.MaxValue
                                If MaxValue IsNot Nothing Then
                                    If GetDbl(MaxValue) < lMax Then
                                        lMax = GetDbl(MaxValue)
                                    End If
                                End If

                        End Select

                        If lVal < lMin Or lVal > lMax Then
                            ErrorProvider.SetError(TextBox, "This value MUST BE >" & lMin.ToString & " AND <=" & lMax.ToString & "!")
                            TextBox.BackColor = Color.Yellow
                            functReturnValue = -999
                        End If
                End Select
            End If

            ' When no error was found, clearing the provider text removes the icon left by an
            ' earlier failed validation.
            If functReturnValue = 0 Then
                ErrorProvider.SetError(TextBox, "")
                TextBox.BackColor = SystemColors.Window
            End If

        Catch ex As Exception
            functReturnValue = -999
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functReturnValue
    End Function

    ''' <summary>
    ''' Flags an empty TextBox with -1101. Whitespace counts as content, so "  " passes. On success
    ''' the back colour becomes White, not SystemColors.Window as in ValidateNumericTextBox.
    ''' </summary>
    Friend Function ValidateBlankTextBox(ByRef TextBox As TextBox, ByRef ErrorProvider As ErrorProvider) As Integer
        Try
            If String.IsNullOrEmpty(TextBox.Text) Then
                ErrorProvider.SetError(TextBox, "This value cannot be blank!")
                TextBox.BackColor = Color.Yellow
                Return -1101
            Else
                ErrorProvider.SetError(TextBox, "")
                TextBox.BackColor = Color.White
                Return 0
            End If

        Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
            Return -999
        End Try
    End Function

    ''' <summary>
    ''' Grid version of the blank check with the same -1101 code. A cell whose Value is Nothing
    ''' makes ToString throw, so the Catch returns -999 rather than -1101. DBNull converts to an
    ''' empty string and gives -1101.
    ''' </summary>
    Friend Function ValidateBlankDGVCell(ByRef DatagridViewCell As DataGridViewCell) As Integer
        Try
            Dim value As String = DatagridViewCell.Value.ToString
            If String.IsNullOrEmpty(value) Then
                SetDatagridViewCellWError(DatagridViewCell, "This value cannot be blank!")
                Return -1101
            Else
                ClearDatagridViewCellWError(DatagridViewCell)
                Return 0
            End If

        Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
            Return -999
        End Try
    End Function

#End Region

#Region "Backgroundworker"

    ''' <summary>
    ''' Starts bgw, stopping a run already in progress first. An idle worker is started at once. A
    ''' busy worker with no pending cancel gets CancelAsync, and the method then calls itself, which
    ''' takes the waiting branch. With a cancel pending it polls up to 31 times at 2-second
    ''' intervals, about 62 seconds. CancelAsync only sets CancellationPending, so the worker's
    ''' DoWork must notice it and finish for the wait to end.
    ''' </summary>
    Friend Sub StartBackgroundWorker(ByVal bgw As BackgroundWorker)
    Try
        If bgw.IsBusy Then
            If bgw.CancellationPending Then
                Dim j As Integer = 0
                While bgw.CancellationPending And j <= 30
                    ' Thread.Sleep blocks the caller between polls; DoEvents then lets the UI thread
                    ' deliver the worker's completion, which clears CancellationPending.
                    Thread.Sleep(2000)
                    Application.DoEvents()
                    j = j + 1
                End While
                ' If the cancel is still pending after the wait, the worker is not started and no
                ' message is shown.
                If Not bgw.CancellationPending Then
                    bgw.RunWorkerAsync()
                End If
            Else
                bgw.CancelAsync()
                StartBackgroundWorker(bgw)
            End If
        Else
            bgw.RunWorkerAsync()
        End If

    Catch ex As Exception
        ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
    End Try
    End Sub

    ''' <summary>
    ''' Marks a cell as invalid with error text and a yellow background. An empty ErrorText leaves
    ''' the cell unchanged. ClearDatagridViewCellWError undoes both changes.
    ''' </summary>
    Friend Sub SetDatagridViewCellWError(ByRef cell As DataGridViewCell, ByVal ErrorText As String)
    Try
        If cell IsNot Nothing Then
            If ErrorText.Length > 0 Then
                cell.ErrorText = ErrorText
                cell.Style.BackColor = Color.Yellow
            End If
        End If
    Catch ex As Exception
        ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
    End Try
    End Sub

    ''' <summary>
    ''' Clears a cell's error text and sets its background to White. The validators in this module
    ''' call it when a value passes.
    ''' </summary>
    Friend Sub ClearDatagridViewCellWError(ByRef cell As DataGridViewCell)
    Try
        If cell IsNot Nothing Then
            cell.ErrorText = ""
            cell.Style.BackColor = Color.White
        End If

    Catch ex As Exception
        ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
    End Try
    End Sub

    ''' <summary>
    ''' Requests cancellation of a running worker and returns without waiting. The waiting loop runs
    ''' only when a cancel was already pending before the call. Unlike StartBackgroundWorker, it
    ''' sleeps without Application.DoEvents, up to 31 times for 2 seconds each.
    ''' </summary>
    Friend Sub StopBackgroundWorker(ByRef bgw As BackgroundWorker)
    Try
        Dim i As Integer = 0
        If bgw.IsBusy Then
            If bgw.CancellationPending Then
                While bgw.CancellationPending And i <= 30
                    Thread.Sleep(2000)
                    i = i + 1
                End While
            Else
                bgw.CancelAsync()
            End If
        End If

    Catch ex As Exception
        ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
    End Try
    End Sub

#End Region

    ''' <summary>
    ''' Returns a string of NumbOfDots periods, so 3 gives "...". Zero or a negative count gives an
    ''' empty string.
    ''' </summary>
    Friend Function GetDots(ByVal NumbOfDots As Integer) As String
        Dim functReturnValue As String = ""
        Try
            If NumbOfDots > 0 Then
                For i As Integer = 1 To NumbOfDots
                    functReturnValue &= "."
                Next
            End If

        Catch ex As Exception
            functReturnValue = ""
        End Try
        Return functReturnValue
    End Function

    ''' <summary>
    ''' Trims the name and replaces each character reported by Path.GetInvalidFileNameChars with
    ''' "_", so "a:b?.txt" becomes "a_b_.txt". Backslashes are among those characters, so a full
    ''' path would have its separators replaced too. Nothing fails at Trim, and the Catch returns an
    ''' empty string.
    ''' </summary>
    Public Function CleanUpBadChar(ByVal Filename As String) As String
        Dim functReturnValue As String
        Try
            functReturnValue = Filename.Trim

            If functReturnValue.Length > 0 Then
                For Each element As Char In Path.GetInvalidFileNameChars
                    functReturnValue = Replace(functReturnValue, CStr(element), "_")
                Next
            End If

        Catch ex As Exception
            functReturnValue = ""
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functReturnValue
    End Function

    ''' <summary>
    ''' Object entry point for Boolean conversion. Nothing and DBNull give errorValue; any other
    ''' value is turned into text with ToString and read by the String overload.
    ''' </summary>
    Public Function GetBln(ByVal value As Object, _
                       Optional ByVal defaultValue As Boolean = False, _
                       Optional ByVal errorValue As Boolean = False) As Boolean
        Dim functReturnValue As Boolean = defaultValue
        Try
            If Not value Is Nothing And Not IsDBNull(value) Then
                functReturnValue = GetBln(value.ToString, defaultValue, errorValue)
            Else
                functReturnValue = errorValue
            End If

        Catch ex As Exception
            functReturnValue = errorValue
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functReturnValue
    End Function

    ''' <summary>
    ''' Reads common Boolean spellings after trimming and upper-casing: TRUE, T, YES, Y and 1 give
    ''' True, and FALSE, F, NO, N and 0 give False. Any other non-empty text such as "maybe" leaves
    ''' defaultValue. Nothing, empty or whitespace-only text gives errorValue.
    ''' </summary>
    Public Function GetBln(ByVal value As String, _
                       Optional ByVal defaultValue As Boolean = False, _
                       Optional ByVal errorValue As Boolean = False) As Boolean
        Dim functReturnValue As Boolean = defaultValue
        Try
            If Not String.IsNullOrEmpty(value) Then
                value = Trim(UCase(value))
                If value.Length > 0 Then
                    Select Case value
                        Case "TRUE", "T", "YES", "Y", "1"
                            functReturnValue = True
                        Case "FALSE", "F", "NO", "N", "0"
                            functReturnValue = False
                    End Select
                Else
                    functReturnValue = errorValue
                End If
            Else
                functReturnValue = errorValue
            End If

        Catch ex As Exception
            functReturnValue = errorValue
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functReturnValue
    End Function

    ''' <summary>
    ''' Object overload: Nothing gives errorValue, and any other value goes through ToString to the
    ''' String overload. DBNull becomes an empty string, which the String overload treats as
    ''' non-numeric and maps to errorValue.
    ''' </summary>
    Public Function GetDbl(ByVal value As Object, _
                       Optional ByVal defaultValue As Double = 0, _
                       Optional ByVal errorValue As Double = 0) As Double
        Dim functReturnValue As Double
        Try
            If Not value Is Nothing Then
                functReturnValue = GetDbl(value.ToString, defaultValue, errorValue)
            Else
                functReturnValue = errorValue
            End If

        Catch ex As Exception
            functReturnValue = errorValue
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functReturnValue
    End Function

    ''' <summary>
    ''' Converts text to Double after turning every "," and "." into the current culture's decimal
    ''' separator, so "3,5" and "3.5" both read as 3.5 on either culture. Text with group separators
    ''' such as "1,234.5" then holds two separators, is not numeric, and gives errorValue, as does
    ''' "abc".
    ''' </summary>
    Public Function GetDbl(ByVal value As String, _
                       Optional ByVal defaultValue As Double = 0, _
                       Optional ByVal errorValue As Double = 0) As Double
        Dim functReturnValue As Double = defaultValue
        Try
            If GetDecSeparator() = "." Then
                value = Replace(value, ",", ".")
            Else
                value = Replace(value, ".", ",")
            End If
            If IsNumeric(value) Then
                If Double.TryParse(value, functReturnValue) Then
                    functReturnValue = Double.Parse(value)
                Else
                    functReturnValue = errorValue
                End If
            Else
                functReturnValue = errorValue
            End If

        Catch ex As Exception
            functReturnValue = errorValue
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functReturnValue
    End Function

    ''' <summary>
    ''' Finds the current culture's decimal separator by formatting 0.5 and taking the second
    ''' character: "." for "0.5" or "," for "0,5". GetDbl, GetSng, GetFormattedTextValue and
    ''' CheckForScientificFormat use it to normalise number text.
    ''' </summary>
    Public Function GetDecSeparator() As String
        Dim functReturnValue As String
        Try
            functReturnValue = Mid(CSng(0.5).ToString, 2, 1)

        Catch ex As Exception
            functReturnValue = ""
        End Try
        Return functReturnValue
    End Function

    ''' <summary>
    ''' Converts text to a Byte through a Long range check. Non-numeric text, or text that Long
    ''' cannot parse such as "1.5", gives errorValue. A whole number outside 0 to 255, such as "300"
    ''' or "-1", leaves defaultValue. "12" gives 12.
    ''' </summary>
    Public Function GetByte(ByVal value As String, _
                        Optional ByVal defaultValue As Byte = 0, _
                        Optional ByVal errorValue As Byte = 0) As Byte
        Dim functReturnValue As Byte = defaultValue
        Try
            If IsNumeric(value) Then
                Dim lTest As Long = 0
                If Long.TryParse(value, lTest) Then
                    If lTest >= 0 And lTest <= 255 Then
                        If Byte.TryParse(lTest.ToString, functReturnValue) Then
                            functReturnValue = Byte.Parse(value)
                        Else
                            functReturnValue = errorValue
                        End If
                    End If
                Else
                    functReturnValue = errorValue
                End If
            Else
                functReturnValue = errorValue
            End If

        Catch ex As Exception
            functReturnValue = errorValue
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functReturnValue
    End Function

    ''' <summary>
    ''' Object overload: Nothing gives errorValue, and other values go through ToString to the
    ''' String overload.
    ''' </summary>
    Public Function GetByte(ByVal value As Object, _
                        Optional ByVal defaultValue As Byte = 0, _
                        Optional ByVal errorValue As Byte = 0) As Byte
        Dim functReturnValue As Byte
        Try
            If Not value Is Nothing Then
                functReturnValue = GetByte(value.ToString, defaultValue, errorValue)
            Else
                functReturnValue = errorValue
            End If

        Catch ex As Exception
            functReturnValue = errorValue
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functReturnValue
    End Function

    ''' <summary>
    ''' Converts text to Integer. Unlike GetUInt, non-numeric text gives errorValue, not
    ''' defaultValue. Numeric text that does not fit an Integer or has a fraction, such as "1.5" or
    ''' "3000000000", also gives errorValue.
    ''' </summary>
    Public Function GetInt(ByVal value As String, _
                        Optional ByVal defaultValue As Integer = 0, _
                        Optional ByVal errorValue As Integer = 0) As Integer
        Dim functReturnValue As Integer = defaultValue
        Try
            If IsNumeric(value) Then
                If Integer.TryParse(value, functReturnValue) Then
                    functReturnValue = Integer.Parse(value)
                Else
                    functReturnValue = errorValue
                End If
            Else
                functReturnValue = errorValue
            End If

        Catch ex As Exception
            functReturnValue = errorValue
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functReturnValue
    End Function

    ''' <summary>
    ''' Object overload forwarding to the String version; Nothing gives errorValue.
    ''' </summary>
    Public Function GetInt(ByVal value As Object, _
                       Optional ByVal defaultValue As Integer = 0, _
                       Optional ByVal errorValue As Integer = 0) As Integer
        Dim functReturnValue As Integer
        Try
            If Not value Is Nothing Then
                functReturnValue = GetInt(value.ToString, defaultValue, errorValue)
            Else
                functReturnValue = errorValue
            End If

        Catch ex As Exception
            functReturnValue = errorValue
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functReturnValue
    End Function

    ''' <summary>
    ''' Returns value.ToString, or defaultValue for Nothing. DBNull is not Nothing, so it yields an
    ''' empty string rather than defaultValue.
    ''' </summary>
    Public Function GetStr(ByVal value As Object, _
                       Optional ByVal defaultValue As String = "", _
                       Optional ByVal errorValue As String = "") As String
        Dim functReturnValue As String = defaultValue
        Try
            If Not value Is Nothing Then
                functReturnValue = value.ToString
            End If

        Catch ex As Exception
            functReturnValue = errorValue
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functReturnValue
    End Function

    ''' <summary>
    ''' Returns "True" or "False". defaultValue is overwritten at once, and errorValue is used only
    ''' if the If expression throws.
    ''' </summary>
    Public Function GetStrFromBln(ByVal value As Boolean, _
                       Optional ByVal defaultValue As String = "False", _
                       Optional ByVal errorValue As String = "False") As String
        Dim functReturnValue As String
        Try
            functReturnValue = defaultValue
            functReturnValue = If(value, "True", "False")

        Catch ex As Exception
            functReturnValue = errorValue
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functReturnValue
    End Function

    ''' <summary>
    ''' Non-numeric text leaves defaultValue. Numeric text that a UShort cannot hold, such as
    ''' "70000", "-1" or "1.5", gives errorValue.
    ''' </summary>
    Public Function GetUSht(ByVal value As String, _
                        Optional ByVal defaultValue As UShort = 0, _
                        Optional ByVal errorValue As UShort = 0) As UShort
        Dim functReturnValue As UShort = defaultValue
        Try
            If IsNumeric(value) Then
                If UShort.TryParse(value, functReturnValue) Then
                    functReturnValue = UShort.Parse(value)
                Else
                    functReturnValue = errorValue
                End If
            End If

        Catch ex As Exception
            functReturnValue = errorValue
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functReturnValue
    End Function

    ''' <summary>
    ''' Object overload: Nothing leaves DefaultValue, not ErrorValue as in GetBln, GetDbl, GetByte
    ''' and GetInt. Other values go through ToString.
    ''' </summary>
    Public Function GetUSht(ByVal objValue As Object, _
                       Optional ByVal DefaultValue As UShort = 0, _
                       Optional ByVal ErrorValue As UShort = 0) As UShort
        Dim functReturnValue As UShort = DefaultValue
        Try
            If Not objValue Is Nothing Then
                functReturnValue = GetUSht(objValue.ToString, DefaultValue, ErrorValue)
            End If

        Catch ex As Exception
            functReturnValue = ErrorValue
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functReturnValue
    End Function

    ''' <summary>
    ''' Non-numeric text leaves DefaultValue. Numeric text that UInteger.Parse rejects, such as
    ''' "-1", "1.5" or a value above 4294967295, throws inside Parse, so the Catch reports it
    ''' through ErrHnd and returns ErrorValue.
    ''' </summary>
    Public Function GetUInt(ByVal stringValue As String, _
                            Optional ByVal DefaultValue As UInteger = 0, _
                            Optional ByVal ErrorValue As UInteger = 0) As UInteger
        Dim functReturnValue As UInteger = DefaultValue
        Try
            If IsNumeric(stringValue) Then
                functReturnValue = UInteger.Parse(stringValue)
            End If

        Catch ex As Exception
            functReturnValue = ErrorValue
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functReturnValue
    End Function

    ''' <summary>
    ''' Object overload; Nothing leaves DefaultValue. Grid cell values reach the String overload
    ''' through ToString, so an empty or DBNull cell becomes DefaultValue, which the row searches in
    ''' this module compare as 0.
    ''' </summary>
    Public Function GetUInt(ByVal objectValue As Object, _
                            Optional ByVal DefaultValue As UInteger = 0, _
                            Optional ByVal ErrorValue As UInteger = 0) As UInteger
        Dim functReturnValue As UInteger = DefaultValue
        Try
            If Not objectValue Is Nothing Then
                functReturnValue = GetUInt(objectValue.ToString, DefaultValue, ErrorValue)
            End If

        Catch ex As Exception
            functReturnValue = ErrorValue
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functReturnValue
    End Function

    ''' <summary>
    ''' Same pattern as GetUInt for ULong. Non-numeric text gives DefaultValue, and numeric text
    ''' that ULong.Parse rejects is reported through ErrHnd and gives ErrorValue.
    ''' </summary>
    Public Function GetULng(ByVal stringValue As String, _
                            Optional ByVal DefaultValue As ULong = 0, _
                            Optional ByVal ErrorValue As ULong = 0) As ULong
        Dim functReturnValue As ULong = DefaultValue
        Try
            If IsNumeric(stringValue) Then
                functReturnValue = ULong.Parse(stringValue)
            End If

        Catch ex As Exception
            functReturnValue = ErrorValue
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functReturnValue
    End Function

    ''' <summary>
    ''' Object overload; Nothing leaves DefaultValue.
    ''' </summary>
    Public Function GetULng(ByVal objValue As Object, _
                            Optional ByVal DefaultValue As ULong = 0, _
                            Optional ByVal ErrorValue As ULong = 0) As ULong
        Dim functReturnValue As ULong = DefaultValue
        Try
            If Not objValue Is Nothing Then
                functReturnValue = GetULng(objValue.ToString, DefaultValue, ErrorValue)
            End If

        Catch ex As Exception
            functReturnValue = ErrorValue
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functReturnValue
    End Function

    ''' <summary>
    ''' Same pattern for Long. Non-numeric text gives DefaultValue, and text such as "1.5" that
    ''' IsNumeric accepts but Long.Parse rejects goes to ErrHnd and gives ErrorValue. The numeric
    ''' validators read MinValue through this method.
    ''' </summary>
    Public Function GetLng(ByVal stringValue As String, _
                            Optional ByVal DefaultValue As Long = 0, _
                            Optional ByVal ErrorValue As Long = 0) As Long
        Dim functReturnValue As Long = DefaultValue
        Try
            If IsNumeric(stringValue) Then
                functReturnValue = Long.Parse(stringValue)
            End If

        Catch ex As Exception
            functReturnValue = ErrorValue
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functReturnValue
    End Function

    ''' <summary>
    ''' Object overload; Nothing leaves defaultValue.
    ''' </summary>
    Public Function GetLng(ByVal value As Object, _
                        Optional ByVal defaultValue As Long = 0, _
                        Optional ByVal errorValue As Long = 0) As Long
        Dim functReturnValue As Long = defaultValue
        Try
            If Not value Is Nothing Then
                functReturnValue = GetLng(value.ToString, defaultValue, errorValue)
            End If

        Catch ex As Exception
            functReturnValue = errorValue
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functReturnValue
    End Function

    ''' <summary>
    ''' Object overload; Nothing leaves DefaultValue.
    ''' </summary>
    Public Function GetSng(ByVal value As Object, _
                        Optional ByVal DefaultValue As Single = 0, _
                        Optional ByVal ErrorValue As Single = 0) As Single
        Dim functReturnValue As Single = DefaultValue
        Try
            If Not value Is Nothing Then
                functReturnValue = GetSng(value.ToString, DefaultValue, ErrorValue)
            End If

        Catch ex As Exception
            functReturnValue = ErrorValue
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functReturnValue
    End Function

    ''' <summary>
    ''' Like GetDbl, turns "," and "." into the culture's separator before reading, so "2,5" and
    ''' "2.5" both give 2.5. Non-numeric text leaves DefaultValue, and a Single.Parse failure is
    ''' reported and gives ErrorValue.
    ''' </summary>
    Public Function GetSng(ByVal value As String, _
                        Optional ByVal DefaultValue As Single = 0, _
                        Optional ByVal ErrorValue As Single = 0) As Single
        Dim functReturnValue As Single = DefaultValue
        Try
            If GetDecSeparator() = "." Then
                value = Replace(value, ",", ".")
            Else
                value = Replace(value, ".", ",")
            End If
            If IsNumeric(value) Then
                functReturnValue = Single.Parse(value)
            End If

        Catch ex As Exception
            functReturnValue = ErrorValue
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functReturnValue
    End Function

#Region "GetScureString"

    ''' <summary>
    ''' Converts a plain string to a SecureString through the SecurePassword property of a
    ''' NetworkCredential with an empty user name. On failure the result is Nothing.
    ''' </summary>
    Public Function GetSecureString(ByVal value As String) As Security.SecureString
        Dim functReturnValue As Security.SecureString
        Try
            functReturnValue = (New Net.NetworkCredential("", value)).SecurePassword


        Catch ex As Exception
            functReturnValue = Nothing
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functReturnValue

    End Function

#End Region

#Region "Path Filenames"

    ''' <summary>
    ''' Returns the file name without folder and extension, but only when the text contains a dot
    ''' somewhere; "report" with no dot gives an empty string. The dot may sit in a folder name, so
    ''' "C:\a.b\file" gives "file". An exception gives the literal "ERROR".
    ''' </summary>
    Public Function GetFilenameWithoutExt(ByVal filename As String) As String
        Dim functReturnValue As String = String.Empty
        Try
            If InStr(filename, ".", CompareMethod.Text) > 0 Then
                functReturnValue = Path.GetFileNameWithoutExtension(filename)
            End If

        Catch ex As Exception
            functReturnValue = "ERROR"
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functReturnValue
    End Function

    ''' <summary>
    ''' Returns the folder part through Path.GetDirectoryName, again only when a dot appears
    ''' somewhere in the text; a path with no dot gives an empty string.
    ''' </summary>
    Public Function GetPath(ByVal FullFilename As String) As String
        Dim functReturnValue As String = String.Empty
        Try
            If InStr(FullFilename, ".", CompareMethod.Text) > 0 Then
                functReturnValue = Path.GetDirectoryName(FullFilename)
            End If

        Catch ex As Exception
            functReturnValue = String.Empty
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functReturnValue
    End Function

    ''' <summary>
    ''' Returns the file name with its extension through Path.GetFileName, under the same dot rule.
    ''' </summary>
    Public Function GetFilename(ByVal FullFilename As String) As String
        Dim functReturnValue As String = String.Empty
        Try
            If InStr(FullFilename, ".", CompareMethod.Text) > 0 Then
                functReturnValue = Path.GetFileName(FullFilename)
            End If

        Catch ex As Exception
            functReturnValue = String.Empty
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functReturnValue
    End Function

#End Region

    ''' <summary>
    ''' Fills a device-list row from a discovery result. Text fields are cut with Left to fixed
    ''' lengths of 50, 255, 63 and 15 characters. The Orig_ columns get the same instance number,
    ''' DHCP flag and IP address as the current ones, so IsIPControllerUpdateNeeded sees no change
    ''' until the user edits them, and GetDeviceListRow can still find the row by Orig_InstNumber.
    ''' </summary>
    Friend Sub UpdateDeviceListRow(ByRef drDeviceList As Utils_DS.DeviceListRow, ByRef oDeviceInfo As DiscoveredDeviceInfo)
    Try
        With oDeviceInfo
            drDeviceList.Discovered = True

            drDeviceList.DeviceName = Left(.DeviceName, 50)
            drDeviceList.SystemName = Left(.SystemName, 255)

            drDeviceList.MACAddress = .MacAddress
            drDeviceList.ModelName = Left(.ModelName, 50)
            drDeviceList.Status = Left(.StatusDescription, 255)

            drDeviceList.InstanceNumber = .Instancenumber
            drDeviceList.Orig_InstNumber = .Instancenumber
            drDeviceList.ControllerNumber = .ControllerNumber

            drDeviceList.DHCPEnabled = .DHCPenabled
            drDeviceList.Orig_DHCPEnabled = .DHCPenabled
            drDeviceList.ComputerName = Left(.ComputerName, 63)
            drDeviceList.IPAddress = Left(.IPAddress, 15)
            drDeviceList.Orig_IPAddress = Left(.IPAddress, 15)

            ' In TransferToComputer mode each device needs a target file. The data folder is
            ' pInitSettings.UploadFolderPath, or pGlobalInfo.BlankUploadPath when that is empty,
            ' and it is created if missing. A failure to create it is ignored and the name is
            ' still built.
            If p_ToolMode = EnuToolMode.TransferToComputer Then
                Dim strDataFolder As String = If(String.IsNullOrEmpty(pInitSettings.UploadFolderPath), pGlobalInfo.BlankUploadPath, pInitSettings.UploadFolderPath)
                Try
                    If Not Directory.Exists(strDataFolder) Then
                        Directory.CreateDirectory(strDataFolder)
                    End If
                Catch dirEx As Exception
                End Try

                ' The CAF name is "<folder>\<device name>-<MAC>.caf" on MS/TP and
                ' "<folder>\<device name>-<controller number>.caf" on BACnet/IP. Characters such
                ' as "/" and ":" in the device name become "-", so device "AHU/1" with MAC 12 on
                ' MS/TP gives "...\AHU-1-12.caf". Other bus types leave CAFfilename unchanged.
                Select Case p_ComunicationBusType
                    Case EnuComunicationBusType.BACnet_MSTP
                        drDeviceList.CAFfilename = strDataFolder & "\" & ModUtility.ReplaceInvalidFileCharacters(drDeviceList.DeviceName) & "-" & drDeviceList.MACAddress.ToString & ".caf"
                    Case EnuComunicationBusType.BACnet_IP
                        drDeviceList.CAFfilename = strDataFolder & "\" & ModUtility.ReplaceInvalidFileCharacters(drDeviceList.DeviceName) & "-" & drDeviceList.ControllerNumber.ToString & ".caf"
                End Select
            End If

            drDeviceList.DeviceObject = oDeviceInfo.DeviceObject

            ' Both activation flags start from the column defaults in pInitSettings, not from the
            ' discovered device.
            drDeviceList.ActivateAfterTransfer = pInitSettings.ActivateAfterTransferColumnDefault
            drDeviceList.EnableLogicWhenActivated = pInitSettings.EnableLogicWhenActivatedColumnDefault

        End With

    Catch ex As Exception
        ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
    End Try
    End Sub

    ''' <summary>
    ''' Merges one imported spreadsheet row (first layout) into a device-list row. importType 1
    ''' overwrites the imported fields; any other value fills only fields still empty, zero or
    ''' False, unless isNewRow forces the copy. Only columns present in cols are touched. When
    ''' p_ProcessStep is 6 the name, number and CAF fields are skipped. ComputerName, SystemName,
    ''' CAF, DHCP, IP and download-option fields are imported only in TransferToDevice mode.
    ''' </summary>
    Friend Sub UpdateDeviceList01Row(ByRef drDeviceList As Utils_DS.DeviceListRow, _
                                     ByRef drieDeviceList01 As ImpExpExcel_DS.ieDeviceList01Row, _
                                     ByRef cols As DataColumnCollection, ByRef dtDeviceList As Utils_DS.DeviceListDataTable, _
                                     ByVal importType As Integer, ByVal isNewRow As Boolean, ByVal view_ID As Integer, _
                                     ByRef viewColumn As RefData_DS.tViewColumnDataTable)
    Try
        With drieDeviceList01
            If cols.Contains(dtDeviceList.SelectedColumn.ColumnName) Then
                ' Boolean fields are overwritten only when the spreadsheet cell is non-empty, so a
                ' blank cell keeps the current value even for importType 1. Values such as "yes",
                ' "1" or "T" read as True through GetBln.
                If importType = 1 Or Not drDeviceList.Selected Or isNewRow Then
                    If Not String.IsNullOrEmpty(.Selected) Then
                        drDeviceList.Selected = GetBln(.Selected)
                    End If
                End If
            End If
            If cols.Contains(dtDeviceList.ComputerNameColumn.ColumnName) And p_ToolMode = EnuToolMode.TransferToDevice And p_ProcessStep <> 6 Then
                If importType = 1 Or String.IsNullOrEmpty(drDeviceList.ComputerName) Or isNewRow Then
                    drDeviceList.ComputerName = Left(.ComputerName, dtDeviceList.ComputerNameColumn.MaxLength)
                End If
            End If
            If cols.Contains(dtDeviceList.SystemNameColumn.ColumnName) And p_ToolMode = EnuToolMode.TransferToDevice And p_ProcessStep <> 6 Then
                If importType = 1 Or String.IsNullOrEmpty(drDeviceList.SystemName) Or isNewRow Then
                    drDeviceList.SystemName = Left(.SystemName, dtDeviceList.SystemNameColumn.MaxLength)
                End If
            End If
            If cols.Contains(dtDeviceList.DeviceNameColumn.ColumnName) And p_ProcessStep <> 6 Then
                If importType = 1 Or String.IsNullOrEmpty(drDeviceList.DeviceName) Or isNewRow Then
                    drDeviceList.DeviceName = Left(.DeviceName, dtDeviceList.DeviceNameColumn.MaxLength)
                End If
            End If
            If cols.Contains(dtDeviceList.ModelNameColumn.ColumnName) And p_ProcessStep <> 6 Then
                If importType = 1 Or String.IsNullOrEmpty(drDeviceList.ModelName) Or isNewRow Then
                    drDeviceList.ModelName = Left(.ModelName, dtDeviceList.ModelNameColumn.MaxLength)
                End If
            End If
            ' On MS/TP the controller number is imported, and on BACnet/IP the MAC address. They
            ' are read with GetUInt and GetByte, so unreadable text becomes 0.
            If p_ComunicationBusType = EnuComunicationBusType.BACnet_MSTP And p_ProcessStep <> 6 Then
                If cols.Contains(dtDeviceList.ControllerNumberColumn.ColumnName) Then
                    If importType = 1 Or drDeviceList.ControllerNumber = 0 Or isNewRow Then
                        drDeviceList.ControllerNumber = GetUInt(.ControllerNumber)
                    End If
                End If
            End If
            If p_ComunicationBusType = EnuComunicationBusType.BACnet_IP And p_ProcessStep <> 6 Then
                If cols.Contains(dtDeviceList.MACAddressColumn.ColumnName) Then
                    If importType = 1 Or drDeviceList.MACAddress = 0 Or isNewRow Then
                        drDeviceList.MACAddress = GetByte(.MACAddress)
                    End If
                End If
            End If
            ' InstanceNumber and Orig_InstNumber are set together, so the imported number also
            ' becomes the key that GetDeviceListRow searches first.
            If cols.Contains(dtDeviceList.InstanceNumberColumn.ColumnName) And p_ProcessStep <> 6 Then
                If importType = 1 Or drDeviceList.InstanceNumber = CULng(0) Or isNewRow Then
                    drDeviceList.InstanceNumber = GetULng(.InstanceNumber)
                    drDeviceList.Orig_InstNumber = GetULng(.InstanceNumber)
                End If
            End If
            If cols.Contains(dtDeviceList.CAFfilenameColumn.ColumnName) And p_ToolMode = EnuToolMode.TransferToDevice And p_ProcessStep <> 6 Then
                If importType = 1 Or String.IsNullOrEmpty(drDeviceList.CAFfilename) Or isNewRow Then
                    drDeviceList.CAFfilename = Left(.CAFFilename, dtDeviceList.CAFfilenameColumn.MaxLength)
                End If
            End If

            ' DHCPEnabled and Orig_DHCPEnabled are set together, as are the IP address, mask and
            ' router with their Orig_ copies. IsIPControllerUpdateNeeded therefore treats imported
            ' network settings as the baseline, not as a pending change.
            If cols.Contains(dtDeviceList.DHCPEnabledColumn.ColumnName) And p_ToolMode = EnuToolMode.TransferToDevice Then
                If importType = 1 Or Not drDeviceList.DHCPEnabled Or isNewRow Then
                    If Not String.IsNullOrEmpty(.DHCPEnabled) Then
                        drDeviceList.DHCPEnabled = GetBln(.DHCPEnabled)
                    End If
                    If Not String.IsNullOrEmpty(.DHCPEnabled) Then
                        drDeviceList.Orig_DHCPEnabled = GetBln(.DHCPEnabled)
                    End If
                End If
            End If

            If cols.Contains(dtDeviceList.IPAddressColumn.ColumnName) And p_ToolMode = EnuToolMode.TransferToDevice Then
                If importType = 1 Or String.IsNullOrEmpty(drDeviceList.IPAddress) Or isNewRow Then
                    drDeviceList.IPAddress = .IPAddress
                    drDeviceList.Orig_IPAddress = .IPAddress
                End If
            End If
            If cols.Contains(dtDeviceList.IPMaskColumn.ColumnName) And p_ToolMode = EnuToolMode.TransferToDevice Then
                If importType = 1 Or String.IsNullOrEmpty(drDeviceList.IPMask) Or isNewRow Then
                    drDeviceList.IPMask = Left(.IPMask, dtDeviceList.IPMaskColumn.MaxLength)
                    drDeviceList.Orig_IPMask = Left(.IPMask, dtDeviceList.IPMaskColumn.MaxLength)
                End If
            End If
            If cols.Contains(dtDeviceList.IPRouterColumn.ColumnName) And p_ToolMode = EnuToolMode.TransferToDevice Then
                If importType = 1 Or String.IsNullOrEmpty(drDeviceList.IPRouter) Or isNewRow Then
                    drDeviceList.IPRouter = Left(.IPRouter, dtDeviceList.IPRouterColumn.MaxLength)
                    drDeviceList.Orig_IPRouter = Left(.IPRouter, dtDeviceList.IPRouterColumn.MaxLength)
                End If
            End If

            If cols.Contains(dtDeviceList.ActivateAfterTransferColumn.ColumnName) And p_ToolMode = EnuToolMode.TransferToDevice Then
                If importType = 1 Or Not drDeviceList.ActivateAfterTransfer Or isNewRow Then
                    If Not String.IsNullOrEmpty(.ActivateAfterTransfer) Then
                        drDeviceList.ActivateAfterTransfer = GetBln(.ActivateAfterTransfer)
                    End If
                End If
            End If
            If cols.Contains(dtDeviceList.EnableLogicWhenActivatedColumn.ColumnName) And p_ToolMode = EnuToolMode.TransferToDevice Then
                If importType = 1 Or Not drDeviceList.EnableLogicWhenActivated Or isNewRow Then
                    If Not String.IsNullOrEmpty(.EnableLogicWhenActivated) Then
                        drDeviceList.EnableLogicWhenActivated = GetBln(.EnableLogicWhenActivated)
                    End If
                End If
            End If
            If cols.Contains(dtDeviceList.ForceBootDownloadColumn.ColumnName) And p_ToolMode = EnuToolMode.TransferToDevice Then
                If importType = 1 Or Not drDeviceList.ForceBootDownload Or isNewRow Then
                    If Not String.IsNullOrEmpty(.ForceBootDownload) Then
                        drDeviceList.ForceBootDownload = GetBln(.ForceBootDownload)
                    End If
                End If
            End If
            If cols.Contains(dtDeviceList.ForceMainDownloadColumn.ColumnName) And p_ToolMode = EnuToolMode.TransferToDevice Then
                If importType = 1 Or Not drDeviceList.ForceMainDownload Or isNewRow Then
                    If Not String.IsNullOrEmpty(.ForceMainDownload) Then
                        drDeviceList.ForceMainDownload = GetBln(.ForceMainDownload)
                    End If
                End If
            End If

            ' View columns are copied when a view is active and either the tool is in
            ' ReadWriteAttribute mode or the process step is not 6. The list of view columns comes
            ' from the module-level p_dtViewColumn. Each value goes through
            ' CheckForScientificFormat for its data type and is cut to 30 characters.
            If view_ID > 0 AndAlso (p_ToolMode = EnuToolMode.ReadWriteAttribute Or p_ProcessStep <> 6) Then
                Dim columnName As String = ""
                For Each viewRow As RefData_DS.tViewColumnRow In p_dtViewColumn.Rows
                    columnName = GetDTViewColumnName(viewRow)
                    ' A DBNull destination value gives an empty string through ToString, so the
                    ' field counts as empty and is filled.
                    If importType = 1 Or String.IsNullOrEmpty(drDeviceList(columnName).ToString) Or isNewRow Then
                        drDeviceList(columnName) = Left(CheckForScientificFormat(viewRow.DataType, GetStr(.Item(columnName))), 30)
                    End If
                Next
            End If

        End With

    Catch ex As Exception
        ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
    End Try
    End Sub

    ''' <summary>
    ''' Second-layout version of UpdateDeviceList01Row with the same overwrite rules. It also
    ''' imports MainCodeVersion and BootCodeVersion in TransferToDevice mode, cuts the IP address to
    ''' the column's MaxLength, and skips the Selected flag when p_ProcessStep is 6.
    ''' </summary>
    Friend Sub UpdateDeviceList02Row(ByRef drDeviceList As Utils_DS.DeviceListRow, _
                                    ByRef drieDeviceList02 As ImpExpExcel_DS.ieDeviceList02Row, _
                                    ByRef cols As DataColumnCollection, ByRef dtDeviceList As Utils_DS.DeviceListDataTable, _
                                    ByVal importType As Integer, ByVal isNewRow As Boolean, ByVal view_ID As Integer, _
                                    ByRef dtViewColumn As RefData_DS.tViewColumnDataTable)
    Try
        With drieDeviceList02
            If cols.Contains(dtDeviceList.SelectedColumn.ColumnName) And p_ProcessStep <> 6 Then
                If importType = 1 Or Not drDeviceList.Selected Or isNewRow Then
                    If Not String.IsNullOrEmpty(.Selected) Then
                        drDeviceList.Selected = GetBln(.Selected)
                    End If
                End If
            End If
            If cols.Contains(dtDeviceList.ComputerNameColumn.ColumnName) And p_ToolMode = EnuToolMode.TransferToDevice And p_ProcessStep <> 6 Then
                If importType = 1 Or String.IsNullOrEmpty(drDeviceList.ComputerName) Or isNewRow Then
                    drDeviceList.ComputerName = Left(.ComputerName, dtDeviceList.ComputerNameColumn.MaxLength)
                End If
            End If
            If cols.Contains(dtDeviceList.SystemNameColumn.ColumnName) And p_ToolMode = EnuToolMode.TransferToDevice And p_ProcessStep <> 6 Then
                If importType = 1 Or String.IsNullOrEmpty(drDeviceList.SystemName) Or isNewRow Then
                    drDeviceList.SystemName = Left(.SystemName, dtDeviceList.SystemNameColumn.MaxLength)
                End If
            End If
            If cols.Contains(dtDeviceList.DeviceNameColumn.ColumnName) And p_ProcessStep <> 6 Then
                If importType = 1 Or String.IsNullOrEmpty(drDeviceList.DeviceName) Or isNewRow Then
                    drDeviceList.DeviceName = Left(.DeviceName, dtDeviceList.DeviceNameColumn.MaxLength)
                End If
            End If
            If cols.Contains(dtDeviceList.ModelNameColumn.ColumnName) And p_ProcessStep <> 6 Then
                If importType = 1 Or String.IsNullOrEmpty(drDeviceList.ModelName) Or isNewRow Then
                    drDeviceList.ModelName = Left(.ModelName, dtDeviceList.ModelNameColumn.MaxLength)
                End If
            End If
            ' Same bus-dependent choice as in the first layout: the controller number on MS/TP and
            ' the MAC address on BACnet/IP.
            If p_ComunicationBusType = EnuComunicationBusType.BACnet_MSTP And p_ProcessStep <> 6 Then
                If cols.Contains(dtDeviceList.ControllerNumberColumn.ColumnName) Then
                    If importType = 1 Or drDeviceList.ControllerNumber = 0 Or isNewRow Then
                        drDeviceList.ControllerNumber = GetUInt(.ControllerNumber)
                    End If
                End If
            End If
            If p_ComunicationBusType = EnuComunicationBusType.BACnet_IP And p_ProcessStep <> 6 Then
                If cols.Contains(dtDeviceList.MACAddressColumn.ColumnName) Then
                    If importType = 1 Or drDeviceList.MACAddress = 0 Or isNewRow Then
                        drDeviceList.MACAddress = GetByte(.MACAddress)
                    End If
                End If
            End If
            If cols.Contains(dtDeviceList.InstanceNumberColumn.ColumnName) And p_ProcessStep <> 6 Then
                If importType = 1 Or drDeviceList.InstanceNumber = CULng(0) Or isNewRow Then
                    drDeviceList.InstanceNumber = GetULng(.InstanceNumber)
                    drDeviceList.Orig_InstNumber = GetULng(.InstanceNumber)
                End If
            End If
            If cols.Contains(dtDeviceList.CAFfilenameColumn.ColumnName) And p_ToolMode = EnuToolMode.TransferToDevice And p_ProcessStep <> 6 Then
                If importType = 1 Or String.IsNullOrEmpty(drDeviceList.CAFfilename) Or isNewRow Then
                    drDeviceList.CAFfilename = Left(.CAFFilename, dtDeviceList.CAFfilenameColumn.MaxLength)
                End If
            End If

            If cols.Contains(dtDeviceList.DHCPEnabledColumn.ColumnName) And p_ToolMode = EnuToolMode.TransferToDevice Then
                If importType = 1 Or Not drDeviceList.DHCPEnabled Or isNewRow Then
                    If Not String.IsNullOrEmpty(.DHCPEnabled) Then
                        drDeviceList.DHCPEnabled = GetBln(.DHCPEnabled)
                    End If
                    If Not String.IsNullOrEmpty(.DHCPEnabled) Then
                        drDeviceList.Orig_DHCPEnabled = GetBln(.DHCPEnabled)
                    End If
                End If
            End If

            If cols.Contains(dtDeviceList.IPAddressColumn.ColumnName) And p_ToolMode = EnuToolMode.TransferToDevice Then
                If importType = 1 Or String.IsNullOrEmpty(drDeviceList.IPAddress) Or isNewRow Then
                    drDeviceList.IPAddress = Left(.IPAddress, dtDeviceList.IPAddressColumn.MaxLength)
                    drDeviceList.Orig_IPAddress = Left(.IPAddress, dtDeviceList.IPAddressColumn.MaxLength)
                End If
            End If
            If cols.Contains(dtDeviceList.IPMaskColumn.ColumnName) And p_ToolMode = EnuToolMode.TransferToDevice Then
                If importType = 1 Or String.IsNullOrEmpty(drDeviceList.IPMask) Or isNewRow Then
                    drDeviceList.IPMask = Left(.IPMask, dtDeviceList.IPMaskColumn.MaxLength)
                    drDeviceList.Orig_IPMask = Left(.IPMask, dtDeviceList.IPMaskColumn.MaxLength)
                End If
            End If
            If cols.Contains(dtDeviceList.IPRouterColumn.ColumnName) And p_ToolMode = EnuToolMode.TransferToDevice Then
                If importType = 1 Or String.IsNullOrEmpty(drDeviceList.IPRouter) Or isNewRow Then
                    drDeviceList.IPRouter = Left(.IPRouter, dtDeviceList.IPRouterColumn.MaxLength)
                    drDeviceList.Orig_IPRouter = Left(.IPRouter, dtDeviceList.IPRouterColumn.MaxLength)
                End If
            End If

            If cols.Contains(dtDeviceList.ActivateAfterTransferColumn.ColumnName) And p_ToolMode = EnuToolMode.TransferToDevice Then
                If importType = 1 Or Not drDeviceList.ActivateAfterTransfer Or isNewRow Then
                    If Not String.IsNullOrEmpty(.ActivateAfterTransfer) Then
                        drDeviceList.ActivateAfterTransfer = GetBln(.ActivateAfterTransfer())
                    End If
                End If
            End If
            If cols.Contains(dtDeviceList.EnableLogicWhenActivatedColumn.ColumnName) And p_ToolMode = EnuToolMode.TransferToDevice Then
                If importType = 1 Or Not drDeviceList.EnableLogicWhenActivated Or isNewRow Then
                    If Not String.IsNullOrEmpty(.EnableLogicWhenActivated) Then
                        drDeviceList.EnableLogicWhenActivated = GetBln(.EnableLogicWhenActivated())
                    End If
                End If
            End If
            ' Version texts are taken when the current one is empty, on importType 1 or for new
            ' rows, and are cut to the column's MaxLength.
            If cols.Contains(dtDeviceList.MainCodeVersionColumn.ColumnName) And p_ToolMode = EnuToolMode.TransferToDevice Then
                If importType = 1 Or String.IsNullOrEmpty(drDeviceList.MainCodeVersion) Or isNewRow Then
                    drDeviceList.MainCodeVersion = Left(.MainCodeVersion, dtDeviceList.MainCodeVersionColumn.MaxLength)
                End If
            End If
            If cols.Contains(dtDeviceList.BootCodeVersionColumn.ColumnName) And p_ToolMode = EnuToolMode.TransferToDevice Then
                If importType = 1 Or String.IsNullOrEmpty(drDeviceList.BootCodeVersion) Or isNewRow Then
                    drDeviceList.BootCodeVersion = Left(.BootCodeVersion, dtDeviceList.BootCodeVersionColumn.MaxLength)
                End If
            End If
            If cols.Contains(dtDeviceList.ForceBootDownloadColumn.ColumnName) And p_ToolMode = EnuToolMode.TransferToDevice Then
                If importType = 1 Or Not drDeviceList.ForceBootDownload Or isNewRow Then
                    If Not String.IsNullOrEmpty(.ForceBootDownload) Then
                        drDeviceList.ForceBootDownload = GetBln(.ForceBootDownload)
                    End If
                End If
            End If
            If cols.Contains(dtDeviceList.ForceMainDownloadColumn.ColumnName) And p_ToolMode = EnuToolMode.TransferToDevice Then
                If importType = 1 Or Not drDeviceList.ForceMainDownload Or isNewRow Then
                    If Not String.IsNullOrEmpty(.ForceMainDownload) Then
                        drDeviceList.ForceMainDownload = GetBln(.ForceMainDownload)
                    End If
                End If
            End If

            ' View columns follow the same rules as in UpdateDeviceList01Row, with the loop
            ' reading p_dtViewColumn.
            If view_ID > 0 AndAlso (p_ToolMode = EnuToolMode.ReadWriteAttribute Or p_ProcessStep <> 6) Then
                Dim columnName As String = ""
                For Each viewRow As RefData_DS.tViewColumnRow In p_dtViewColumn.Rows
                    columnName = GetDTViewColumnName(viewRow)
                    If importType = 1 Or String.IsNullOrEmpty(drDeviceList(columnName).ToString) Or isNewRow Then
                        drDeviceList(columnName) = Left(CheckForScientificFormat(viewRow.DataType, GetStr(.Item(columnName))), 30)
                    End If
                Next
            End If

        End With

    Catch ex As Exception
        ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
    End Try
    End Sub

    ''' <summary>
    ''' Third-layout import with a reduced field set: Selected, device and model names, the
    ''' bus-dependent controller number or MAC address, the instance number pair and the view
    ''' columns. It uses the same importType, isNewRow and p_ProcessStep rules. No network, CAF or
    ''' download fields are read from this layout.
    ''' </summary>
    Friend Sub UpdateDeviceList03Row(ByRef drDeviceList As Utils_DS.DeviceListRow, _
                                    ByRef drieDeviceList03 As ImpExpExcel_DS.ieDeviceList03Row, _
                                    ByRef cols As DataColumnCollection, ByRef dtDeviceList As Utils_DS.DeviceListDataTable, _
                                    ByVal importType As Integer, ByVal isNewRow As Boolean, ByVal view_ID As Integer, _
                                    ByRef viewColumn As RefData_DS.tViewColumnDataTable)
    Try
        With drieDeviceList03
            If cols.Contains(dtDeviceList.SelectedColumn.ColumnName) Then
                If importType = 1 Or Not drDeviceList.Selected Or isNewRow Then
                    If Not String.IsNullOrEmpty(.Selected) Then
                        drDeviceList.Selected = GetBln(.Selected)
                    End If
                End If
            End If
            If cols.Contains(dtDeviceList.DeviceNameColumn.ColumnName) And p_ProcessStep <> 6 Then
                If importType = 1 Or String.IsNullOrEmpty(drDeviceList.DeviceName) Or isNewRow Then
                    drDeviceList.DeviceName = Left(.DeviceName, dtDeviceList.DeviceNameColumn.MaxLength)
                End If
            End If
            If cols.Contains(dtDeviceList.ModelNameColumn.ColumnName) And p_ProcessStep <> 6 Then
                If importType = 1 Or String.IsNullOrEmpty(drDeviceList.ModelName) Or isNewRow Then
                    drDeviceList.ModelName = Left(.ModelName, dtDeviceList.ModelNameColumn.MaxLength)
                End If
            End If
            If p_ComunicationBusType = EnuComunicationBusType.BACnet_MSTP And p_ProcessStep <> 6 Then
                If cols.Contains(dtDeviceList.ControllerNumberColumn.ColumnName) Then
                    If importType = 1 Or drDeviceList.ControllerNumber = 0 Or isNewRow Then
                        drDeviceList.ControllerNumber = GetUInt(.ControllerNumber)
                    End If
                End If
            End If
            If p_ComunicationBusType = EnuComunicationBusType.BACnet_IP And p_ProcessStep <> 6 Then
                If cols.Contains(dtDeviceList.MACAddressColumn.ColumnName) Then
                    If importType = 1 Or drDeviceList.MACAddress = 0 Or isNewRow Then
                        drDeviceList.MACAddress = GetByte(.MACAddress)
                    End If
                End If
            End If
            If cols.Contains(dtDeviceList.InstanceNumberColumn.ColumnName) And p_ProcessStep <> 6 Then
                If importType = 1 Or drDeviceList.InstanceNumber = CULng(0) Or isNewRow Then
                    drDeviceList.InstanceNumber = GetULng(.InstanceNumber)
                    drDeviceList.Orig_InstNumber = GetULng(.InstanceNumber)
                End If
            End If

            If view_ID > 0 AndAlso (p_ToolMode = EnuToolMode.ReadWriteAttribute Or p_ProcessStep <> 6) Then
                Dim columnName As String = ""
                For Each viewRow As RefData_DS.tViewColumnRow In p_dtViewColumn.Rows
                    columnName = GetDTViewColumnName(viewRow)
                    If importType = 1 Or String.IsNullOrEmpty(drDeviceList(columnName).ToString) Or isNewRow Then
                        drDeviceList(columnName) = Left(CheckForScientificFormat(viewRow.DataType, GetStr(.Item(columnName))), 30)
                    End If
                Next
            End If

        End With

    Catch ex As Exception
        ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
    End Try
    End Sub

    ''' <summary>
    ''' Copies the process status and the ACSVersion and DMCSVersion values from one device row to
    ''' another. Nothing is copied unless both rows are given.
    ''' </summary>
    Friend Sub UpdateDeviceListRow(ByRef drDeviceList_Dest As Utils_DS.DeviceListRow, ByRef drDeviceList_Src As Utils_DS.DeviceListRow)
    Try
        If drDeviceList_Dest IsNot Nothing And drDeviceList_Src IsNot Nothing Then
            With drDeviceList_Src
                drDeviceList_Dest.ProcessStatus = .ProcessStatus
                drDeviceList_Dest.ACSVersion = .ACSVersion
                drDeviceList_Dest.DMCSVersion = .DMCSVersion
            End With
        End If

    Catch ex As Exception
        ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
    End Try
    End Sub

    Friend Function GetIPFromCmbText(ByVal cmbText As String) As String
        Dim functReturnValue As String = "0.0.0.0"
        Try
            If cmbText.Length > 0 Then
                Dim i As Integer = InStr(cmbText, "[")
                Dim ii As Integer = InStr(cmbText, "]")
                functReturnValue = Mid(cmbText, i + 1, ii - (i + 1))
            End If

        Catch ex As Exception
            functReturnValue = "0.0.0.0"
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functReturnValue
    End Function

    ''' <summary>
    ''' Returns one dot-separated part as a Byte, with byteIndex 0 being the first part. Text with
    ''' more than four parts returns 0. An index beyond the parts present, or a part outside 0 to
    ''' 255, throws, and the Catch returns 0 without calling ErrHnd.
    ''' </summary>
    Friend Function GetByteFromIP(ByVal IPaddress As String, ByVal byteIndex As Short) As Byte
        Dim functReturnValue As Byte = 0
        Try
            If IPaddress.Length > 0 And byteIndex >= 0 And byteIndex <= 3 Then
                Dim vb As String() = IPaddress.Split("."c)
                If vb.GetLowerBound(0) <= 3 And vb.GetUpperBound(0) <= 3 Then
                    functReturnValue = Byte.Parse(vb(byteIndex))
                End If
            End If
        Catch ex As Exception
            functReturnValue = 0
        End Try
        Return functReturnValue
    End Function

    ''' <summary>
    ''' Accepts dotted text of 7 to 15 characters with exactly four parts, each one a value that
    ''' Byte.TryParse accepts, so 0 to 255. The length limits reject text too short or too long for
    ''' four such parts before the split.
    ''' </summary>
    Friend Function IsValidIPAddress(ByVal ipAddress As String) As Boolean
        Dim functReturnvalue As Boolean = False
        Try
            If ipAddress.Length >= 7 And ipAddress.Length <= 15 Then
                Dim octets() As String = Split(ipAddress, ".")
                If octets.GetUpperBound(0) = 3 Then
                    Dim myValue As Byte
                    If Byte.TryParse(octets(0), myValue) Then
                        If Byte.TryParse(octets(1), myValue) Then
                            If Byte.TryParse(octets(2), myValue) Then
                                If Byte.TryParse(octets(3), myValue) Then
                                    functReturnvalue = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            functReturnvalue = False
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functReturnvalue
    End Function

    ''' <summary>
    ''' Asks a Yes/No question built from two message lines separated by a blank line. Yes gives
    ''' DialogResult.Yes, and No or closing the box gives DialogResult.No. Abort signals an
    ''' exception while showing the box.
    ''' </summary>
    Friend Function ShowDeleteMsgBox(ByVal title As String, ByVal messageRow1 As String, ByVal messageRow2 As String) As System.Windows.Forms.DialogResult
        Dim functReturnvalue As DialogResult = DialogResult.No
        Try
            Dim tmpString As String = messageRow1 & vbCrLf & vbCrLf & messageRow2

            If MsgBox(tmpString, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, title) = MsgBoxResult.Yes Then
                functReturnvalue = DialogResult.Yes
            End If

        Catch ex As Exception
            functReturnvalue = DialogResult.Abort
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functReturnvalue
    End Function

    ''' <summary>
    ''' Returns the child at ChildNodeIndex, or Nothing when Node is Nothing or has too few
    ''' children, so lookups can be chained without checks.
    ''' </summary>
    Friend Function GetChildNode(ByRef Node As XmlNode, ByVal ChildNodeIndex As Integer) As XmlNode
        Dim functReturnValue As XmlNode = Nothing
        Try
            If Node IsNot Nothing Then
                If Node.ChildNodes.Count > ChildNodeIndex Then
                    functReturnValue = Node.ChildNodes(ChildNodeIndex)
                End If

            End If

        Catch ex As Exception
            functReturnValue = Nothing
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functReturnValue
    End Function

    ''' <summary>
    ''' Returns the node's InnerText, or an empty string for Nothing.
    ''' </summary>
    Friend Function GetNodeInnerText(ByRef Node As XmlNode) As String
        Dim functReturnValue As String = ""
        Try
            If Node IsNot Nothing Then
                functReturnValue = Node.InnerText
            End If

        Catch ex As Exception
            functReturnValue = ""
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functReturnValue
    End Function

    ''' <summary>
    ''' Reads the text of a grandchild node by index path. GetChildNode and GetNodeInnerText both
    ''' accept Nothing, so a missing level anywhere gives an empty string instead of an exception.
    ''' </summary>
    Friend Function GetChildChildNodeInnerText(ByRef Node As XmlNode, ByVal ChildNodeIndex As Integer, Optional ByVal ChildChildNodeIndex As Integer = 0) As String
        Dim ChildNode As XmlNode = ModUtility.GetChildNode(Node, ChildNodeIndex)
        Dim ChildChildNode As XmlNode = ModUtility.GetChildNode(ChildNode, ChildChildNodeIndex)
        Return ModUtility.GetNodeInnerText(ChildChildNode)
    End Function

    ''' <summary>
    ''' Finds a device row through the table's primary key. The key must be (controller number,
    ''' instance number) on BACnet/IP and the MAC address on other buses, because Rows.Find throws
    ''' when the key value count does not match the primary key. Nothing comes back when no row has
    ''' the key. There is no Try here, so errors reach the caller.
    ''' </summary>
    Friend Function FindByControllerNumber(ByRef DT As Utils_DS.DeviceListDataTable, ByVal ControllerNumber As UInteger, _
                                           ByVal InstanceNumber As ULong, ByVal MACAddress As UInteger) As Utils_DS.DeviceListRow
        If p_ComunicationBusType = EnuComunicationBusType.BACnet_IP Then
            Return DirectCast(DT.Rows.Find(New Object() {ControllerNumber, InstanceNumber}), Utils_DS.DeviceListRow)
        Else
            Return DirectCast(DT.Rows.Find(New Object() {MACAddress}), Utils_DS.DeviceListRow)
        End If
    End Function

#Region "RefData"

    ''' <summary>
    ''' Saves the reference data to pRefData_Filename and keeps the previous file as
    ''' "&lt;name&gt;.bak". The old backup is deleted, the current file is copied to the backup and
    ''' then deleted, and the new data is written. The shared pRefData_DS is then cleared and
    ''' reloaded from that file. Returns 0 on success or -999 on failure; if writing fails after the
    ''' delete, the previous content remains in the .bak file.
    ''' </summary>
    Friend Function SaveRefDataDS(ByRef refData As RefData_DS) As Integer
        Try
            Dim functreturnvalue As Integer = -99
            Dim sBakFile As String = pRefData_Filename & ".bak"
            If File.Exists(pRefData_Filename) Then
                If File.Exists(sBakFile) Then
                    Kill(sBakFile)
                End If
                If Not File.Exists(sBakFile) Then
                    FileCopy(pRefData_Filename, sBakFile)
                End If
                Kill(pRefData_Filename)
            End If

            refData.WriteXml(pRefData_Filename)
            pRefData_DS.Clear()
            pRefData_DS.ReadXml(pRefData_Filename)
            functreturnvalue = 0
            Return functreturnvalue
        Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
            Return -999
        End Try
    End Function

#End Region

#Region "Add lists"

    ''' <summary>
    ''' Binds the host table to a ComboBox that shows DisplayColumn and returns ID as SelectedValue.
    ''' DisplayMember and ValueMember are set before DataSource so the list uses them as soon as it
    ''' is bound.
    ''' </summary>
    Friend Sub LoadHostCombo(ByRef comboBox As ComboBox, ByVal tHost As RefData_DS.tHostDataTable)
        Try
            comboBox.DisplayMember = "DisplayColumn"
            comboBox.ValueMember = "ID"
            comboBox.DataSource = tHost

        Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

#End Region

#Region "Devices"

    ''' <summary>
    ''' Normalises a value's text for its property type. BACOID, STRING, STRUCT, ARRAY and LISTOF
    ''' pass through unchanged; BOOLEAN gives "true" or "false"; integer types are parsed and
    ''' printed again; FLOAT is printed with "." as the decimal separator. Unknown types give an
    ''' empty string.
    ''' </summary>
    Friend Function GetFormattedTextValue(ByVal propertyType As String, ByVal value As String) As String
        Dim fnReturnValue As String = String.Empty
        Try
            Select Case propertyType.ToUpper
                Case "BACOID"
                    fnReturnValue = value
                Case "STRING"
                    fnReturnValue = value
                Case "BOOLEAN"
                    ' Spaces are removed and the text is lower-cased, so "TRUE" and "1" both give
                    ' "true". A number other than 0 or 1, or any other word, gives an empty
                    ' string.
                    value = Replace(value.ToLower, " ", "")
                    If IsNumeric(value) Then
                        Select Case Int32.Parse(value)
                            Case 0
                                fnReturnValue = "false"
                            Case 1
                                fnReturnValue = "true"
                        End Select
                    Else
                        If value = "true" Or value = "false" Then
                            fnReturnValue = value
                        End If
                    End If

                ' Numeric text is printed again in plain form, so " 007" gives "7", and
                ' non-numeric text gives "0". Numeric text that does not fit the type, such as
                ' "300" for UNSIGNEDBYTE or "1.5", throws in Parse, and the Catch returns an empty
                ' string.
                Case "UNSIGNEDBYTE"
                    value = Replace(value, " ", "")
                    If IsNumeric(value) Then
                        fnReturnValue = Byte.Parse(value).ToString
                    Else
                        fnReturnValue = "0"
                    End If

                Case "UNSIGNEDSHORT"
                    value = Replace(value, " ", "")
                    If IsNumeric(value) Then
                        fnReturnValue = UInt16.Parse(value).ToString
                    Else
                        fnReturnValue = "0"
                    End If

                Case "UNSIGNEDLONG"
                    value = Replace(value, " ", "")
                    If IsNumeric(value) Then
                        fnReturnValue = UInt64.Parse(value).ToString
                    Else
                        fnReturnValue = "0"
                    End If

                ' On a culture using ",", "3.5" is first turned into "3,5" for parsing, and the
                ' printed result "3,5" is turned back into "3.5". The output therefore uses a
                ' period on either culture.
                Case "FLOAT"
                    Dim decSeparator As String = ModUtility.GetDecSeparator
                    If decSeparator = "." Then
                        value = Replace(value, ",", ".")
                        If IsNumeric(value) Then
                            fnReturnValue = Double.Parse(value).ToString
                        Else
                            fnReturnValue = "0"
                        End If
                    Else
                        value = Replace(value, ".", ",")
                        If IsNumeric(value) Then
                            fnReturnValue = Replace(Double.Parse(value).ToString, ",", ".")
                        Else
                            fnReturnValue = "0"
                        End If
                    End If

                ' ENUM values are printed again as Int32, and non-numeric text gives "0".
                Case "ENUM"
                    value = Replace(value, " ", "")
                    If IsNumeric(value) Then
                        fnReturnValue = Int32.Parse(value).ToString
                    Else
                        fnReturnValue = "0"
                    End If

                Case "STRUCT"
                    fnReturnValue = value
                Case "ARRAY"
                    fnReturnValue = value
                Case "LISTOF"
                    fnReturnValue = value
            End Select

        Catch ex As Exception
            fnReturnValue = String.Empty
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return fnReturnValue
    End Function

    ''' <summary>
    ''' For FLOAT values, text in exponent form is parsed with Double.Parse and printed again with
    ''' ToString, and long decimal text is then cut to 6 decimal places. Other property types return
    ''' value unchanged. Non-numeric text in exponent form gives "0", and a parse failure in the
    ''' rounding step gives an empty string.
    ''' </summary>
    Friend Function CheckForScientificFormat(ByVal propertyType As String, ByVal value As String) As String
        Dim functionReturnValue As String = value
        Try
            Select Case propertyType.ToUpper
                Case "FLOAT"
                    Dim decSeparator As String = ModUtility.GetDecSeparator
                    ' Only an upper-case "E-" or "E+" marks exponent form, so "1e-5" is not
                    ' detected here.
                    Dim i As Integer = InStr(value, "E-")
                    If i = 0 Then
                        i = InStr(value, "E+")
                    End If
                    If i > 0 Then 'SCIENTIFIC NUMBER
                        If decSeparator = "." Then
                            value = Replace(value, ",", ".")
                            If IsNumeric(value) Then
                                functionReturnValue = Double.Parse(value).ToString
                            Else
                                functionReturnValue = "0"
                            End If
                        Else
                            value = Replace(value, ".", ",")
                            If IsNumeric(value) Then
                                functionReturnValue = Replace(Double.Parse(value).ToString, ",", ".")
                            Else
                                functionReturnValue = "0"
                            End If

                        End If


                    End If

                    ' Rounding applies when the text is longer than 12 characters and has more
                    ' than 6 characters after the first "."; "3.14159265358979" (16 characters)
                    ' becomes "3.141593". The period is turned into the culture separator for
                    ' Double.Parse and turned back afterwards when the text had a period.
                    If functionReturnValue.Length > 12 Then
                        Dim ii As Integer = InStr(functionReturnValue, ".")
                        If functionReturnValue.Length - ii > 6 Then
                            functionReturnValue = Math.Round(Double.Parse(Replace(functionReturnValue, ".", decSeparator)), 6).ToString
                            If ii > 0 Then
                                functionReturnValue = Replace(functionReturnValue, decSeparator, ".")
                            End If
                        End If
                    End If

            End Select

        Catch ex As Exception
            functionReturnValue = ""
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functionReturnValue
    End Function

    ''' <summary>
    ''' Builds an empty DataTable with one String column per column of a view, named by
    ''' GetDTViewColumnName and captioned with DisplayLabel. The view read from
    ''' pRefData_DS.tViewColumn is view_ID + 1, so view_ID 3 reads the rows with View_ID 4, and a
    ''' row with ID 7 becomes column "_v4_c7". A view_ID of 0 or less returns a table with no
    ''' columns, and a failure returns Nothing.
    ''' </summary>
    Friend Function AddCustomViewColumn(ByVal view_ID As Integer, ByRef tViewColumn As RefData_DS.tViewColumnDataTable) As DataTable
        Dim functReturnValue As New DataTable
        Try
            If view_ID > 0 Then
                view_ID = view_ID + 1
                Dim dt_tViewColumn As New RefData_DS.tViewColumnDataTable
                Dim columnName As String = ""
                Dim columnLenght As Integer = 30

                Dim dv As New DataView(pRefData_DS.tViewColumn, "View_ID = " & view_ID.ToString, "View_ID", DataViewRowState.CurrentRows)
                If dv IsNot Nothing Then
                    dt_tViewColumn.Merge(dv.ToTable)
                    For Each row As RefData_DS.tViewColumnRow In dt_tViewColumn.Rows
                        columnName = GetDTViewColumnName(row)
                        If row.DataType.ToUpper = "STRING" Then
                            columnLenght = row.MaxLength
                        Else
                            columnLenght = 30
                        End If
                        ' Every view column is a nullable String with default "" and no length
                        ' limit, whatever the attribute's data type. The UpdateDeviceList0xRow
                        ' methods store values there as text cut to 30 characters.
                        Dim newColumn As New DataColumn
                        With newColumn
                            .AllowDBNull = True
                            .AutoIncrement = False
                            .AutoIncrementSeed = 0
                            .AutoIncrementStep = 1
                            .Caption = row.DisplayLabel
                            .DataType = GetType(String)
                            .DefaultValue = ""
                            .Expression = ""
                            .MaxLength = -1
                            .ColumnName = columnName
                            .ReadOnly = False
                            .Unique = False
                        End With
                        functReturnValue.Columns.Add(newColumn)

                    Next
                    ' The temporary DataView and table are disposed once the columns have been
                    ' added.
                    functReturnValue.AcceptChanges()
                    dv.Dispose()
                    dv = Nothing
                    dt_tViewColumn.Dispose()
                    dt_tViewColumn = Nothing
                End If
            End If

        Catch ex As Exception
            functReturnValue = Nothing
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functReturnValue
    End Function

    ''' <summary>
    ''' Decides from the model name whether a device is listed. The first three characters must be
    ''' one of the prefixes allowed for the current communication method, a shorter list for
    ''' NxEPassThru. The first six must not be an SNC prefix, and the full name must not be in the
    ''' exclusion list. Comparison ignores case through ToUpper. Names shorter than six characters
    ''' return False, after ErrHnd when Substring throws.
    ''' </summary>
    Friend Function IsListableDevice(ByVal modelName As String) As Boolean
        Dim functReturnValue As Boolean = False
        Try
            ' The "|" delimiters around both the name part and the list make InStr match whole
            ' entries, so "MS-" cannot match inside a longer entry.
            Dim modelName001 As String = "|" & modelName.Substring(0, 3).ToUpper & "|"
            If p_ComunicationMethod = EnuComunicationMethod.NxEPassThru Then
                If Not InStr("|MS-|M4-|JC-|LC-|F4-|", modelName001) > 0 Then
                    Exit Function
                End If
            Else
                If Not InStr("|MS-|M4-|FX-|F4-|C4-|JC-|LC-|", modelName001) > 0 Then
                    Exit Function
                End If
            End If

            Dim modelName002 As String = "|" & modelName.Substring(0, 6).ToUpper & "|"
            If InStr("|MS-SNC|M4-SNC|F4-SNC|", modelName002) > 0 Then
                Exit Function
            End If

            Dim modelName003 As String = "|" & modelName.ToUpper & "|"
            If InStr("|MS_INVALID_PRODUCT_ID|LC-ATC1100-0|LC-ATC1500-0|LC-VAC1000-0|LC-VAC3000-0|PK-OEM1800-0|PK-OEM3200-0|", modelName003) > 0 Then
                Exit Function
            End If

            functReturnValue = True

        Catch ex As Exception
            functReturnValue = False
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functReturnValue
    End Function

    Friend Function CleanIPstring(ByVal ipAddress As String) As String
        Dim fnReturnValue As String = "0.0.0.0"
        Try
            ipAddress = Replace(ipAddress, " ", "")
            ipAddress = Replace(ipAddress, "[", "")
            ipAddress = Replace(ipAddress, "]", "")
            ipAddress = Replace(ipAddress, "(", "")
            ipAddress = Replace(ipAddress, ")", "")
            ipAddress = Replace(ipAddress, ",", ".")
            fnReturnValue = ipAddress
        Catch ex As Exception
            fnReturnValue = ""
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return fnReturnValue
    End Function

    ''' <summary>
    ''' Encodes a valid dotted address as four &lt;unsignedByte&gt; elements in order, optionally
    ''' wrapped in &lt;array&gt;. Invalid text gives an empty string. The parts are inserted as
    ''' written, so "01" stays "01".
    ''' </summary>
    Friend Function BuildXmlArrayFromIPAddress(ByVal ipAddress As String, Optional ByVal addArrayLevel As Boolean = False) As String
        Dim functReturnValue As String = ""
        Try
            If IsValidIPAddress(ipAddress) Then
                Dim octets() As String = Split(ipAddress, ".")
                functReturnValue = ""
                If addArrayLevel Then
                    functReturnValue &= "<array>"
                End If
                functReturnValue &= "<unsignedByte>" & octets(0) & "</unsignedByte>"
                functReturnValue &= "<unsignedByte>" & octets(1) & "</unsignedByte>"
                functReturnValue &= "<unsignedByte>" & octets(2) & "</unsignedByte>"
                functReturnValue &= "<unsignedByte>" & octets(3) & "</unsignedByte>"
                If addArrayLevel Then
                    functReturnValue &= "</array>"
                End If
            End If

        Catch ex As Exception
            functReturnValue = ""
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functReturnValue
    End Function

#End Region

#Region "DeviceLoading"

    ''' <summary>
    ''' Reports whether the controller's network settings differ from the values first read. A
    ''' change of the DHCP flag alone is enough. When the flag is unchanged and DHCP is off, any
    ''' difference in IP address, mask or router counts. With DHCP on and unchanged, edited IP
    ''' fields are ignored.
    ''' </summary>
    Friend Function IsIPControllerUpdateNeeded(ByVal deviceListRow As Utils_DS.DeviceListRow) As Boolean
        Dim functReturnValue As Boolean = False
        Try
            If deviceListRow IsNot Nothing Then
                With deviceListRow
                    functReturnValue = Not .DHCPEnabled = .Orig_DHCPEnabled
                    If Not functReturnValue And Not .DHCPEnabled Then
                        functReturnValue = .IPAddress <> .Orig_IPAddress Or _
                                            .IPMask <> .Orig_IPMask Or _
                                            .IPRouter <> .Orig_IPRouter
                    End If
                End With
            End If

        Catch ex As Exception
            functReturnValue = False
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functReturnValue
    End Function

    ''' <summary>
    ''' Deletes the *.caf files directly in the user's Temp\Download folder, not in its subfolders,
    ''' when pInitSettings.DeleteTmpCafFiles is set. A missing folder makes Directory.GetFiles
    ''' throw, and the error goes to ErrHnd. A file that cannot be deleted stops the loop at that
    ''' file.
    ''' </summary>
    Friend Sub DeleteTempCafFiles()
        Try
            If pInitSettings.DeleteTmpCafFiles Then
                Dim dlpath As String = pGlobalInfo.CurrentUsersAppPath & "\Temp\Download"
                For Each fil As String In Directory.GetFiles(dlpath, "*.caf", SearchOption.TopDirectoryOnly) 'Will get all the files with ".caf" files.
                    File.Delete(fil)
                Next
            End If

        Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Finds the selected device-list row for a RemoteFieldDevice. A DeviceFragment containing "i."
    ''' marks a BACnet device, matched by Orig_InstNumber and then InstanceNumber. Any other
    ''' fragment is treated as an MS/TP device matched by MAC address. The DirectCast must fit the
    ''' device's actual type, otherwise the Catch returns Nothing.
    ''' </summary>
    Friend Function GetDeviceListRow(ByRef deviceList As Utils_DS.DeviceListDataTable, ByRef device As RemoteFieldDevice) As Utils_DS.DeviceListRow
        Dim functreturnvalue As Utils_DS.DeviceListRow = Nothing
    Try
        Dim dr As DataRow = Nothing
        If InStr(device.DeviceFragment, "i.") > 0 Then     'Bacnet Address
            Dim oDevice As BACnetDevice = DirectCast(device, BACnetDevice)
            If oDevice IsNot Nothing Then
                Dim instancenumber As UInteger = oDevice.InstanceNumber
                ' Unlike the devicePlan overload, the controller number is not part of the match,
                ' so the first selected row with this instance number is taken.
                Dim selectedRows() As DataRow = deviceList.Select("Orig_InstNumber = " & instancenumber.ToString & " AND Selected = True")
                If selectedRows IsNot Nothing AndAlso selectedRows.Count > 0 Then
                    For Each jrow As DataRow In selectedRows
                        If jrow IsNot Nothing Then
                            dr = jrow
                            Exit For
                        End If
                    Next
                Else
                    selectedRows = deviceList.Select("InstanceNumber = " & instancenumber.ToString & " AND Selected = True")
                    If selectedRows IsNot Nothing AndAlso selectedRows.Count > 0 Then
                        For Each jrow As DataRow In selectedRows
                            If jrow IsNot Nothing Then
                                dr = jrow
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If
        Else                                               'Mstp Address
            Dim oDevice As MstpDevice = DirectCast(device, MstpDevice)
            If oDevice IsNot Nothing Then
                Dim macAddress As UInteger = oDevice.MacAddress
                Dim selectedRows() As DataRow = deviceList.Select("MACAddress = " & macAddress.ToString & " AND Selected = True")
                For Each jrow As DataRow In selectedRows
                    If jrow IsNot Nothing Then
                        dr = jrow
                        Exit For
                    End If
                Next
            End If
        End If

        If dr IsNot Nothing Then
            functreturnvalue = DirectCast(dr, Utils_DS.DeviceListRow)
        End If

    Catch ex As Exception
        functreturnvalue = Nothing
        ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
    End Try
        Return functreturnvalue
    End Function

    ''' <summary>
    ''' Turns a download progress update into the row's DownloadStatus text, ProcessStatus and
    ''' times. Returns True once the update has been applied, and False when either argument is
    ''' Nothing or an error occurs.
    ''' </summary>
    Friend Function UpdateDeviceListRowDownloadStatus(ByRef deviceListRow As Utils_DS.DeviceListRow, ByRef fileProgressUpdate As FileProgressUpdate) As Boolean
        Dim functReturnValue As Boolean = False
        Try
            If deviceListRow IsNot Nothing Then
                If fileProgressUpdate IsNot Nothing Then
                    With deviceListRow
                        Select Case fileProgressUpdate.Status
                            Case FileProgressUpdate.FileProgressStatus.Transferring, FileProgressUpdate.FileProgressStatus.Success
                                ' A successful completion is applied once. The ProcessStatus < 5
                                ' guard stops repeated completion updates from rewriting the text,
                                ' resetting DownloadEndTime or closing the device log a second
                                ' time. With ActivateAfterTransfer set the text becomes "Download
                                ' completed, Activation pending".
                                If fileProgressUpdate.DeviceCompleted Then
                                    If fileProgressUpdate.DeviceCompletedSuccessfully Then
                                        If .ProcessStatus < 5 Then
                                            .DownloadStatus = "Download completed" & IIf(.ActivateAfterTransfer, ", Activation pending", "").ToString
                                            .ProcessStatus = 5
                                            .DownloadEndTime = Date.Now()
                                            pobjDownloadLog.TermDeviceDownloadLog(deviceListRow)

                                        End If
                                    Else
                                        If fileProgressUpdate.DownloadManagerError.HasValue Then
                                            .DownloadStatus = Left("Download completed with error (" & fileProgressUpdate.DownloadManagerError.ToString & ")", 255)
                                        End If
                                    End If
                                Else
                                    ' While transferring, the percentage is read from
                                    ' ModMulticast.p_Update, not from this update.
                                    ' DownloadStartTime is stamped only on the first progress
                                    ' update, when ProcessStatus first rises to Downloading.
                                    .DownloadStatus = Left("Transfer to device in progress: " & ModMulticast.p_Update.ProgressPercentage.ToString & "%", 255)
                                    If .ProcessStatus < ProcessStatus.Downloading Then
                                        .ProcessStatus = ProcessStatus.Downloading
                                        .DownloadStartTime = Date.Now()
                                    End If
                                End If

                            Case FileProgressUpdate.FileProgressStatus.Pending
                                .DownloadStatus = Left("<none>", 255)
                            Case FileProgressUpdate.FileProgressStatus.Verifying
                                .DownloadStatus = Left("Verification", 255)
                            Case FileProgressUpdate.FileProgressStatus.Skipped
                                .DownloadStatus = Left("Skipped", 255)
                            ' The generic "Error occurred" text is replaced by the download
                            ' manager's error code when one is available.
                            Case FileProgressUpdate.FileProgressStatus.Error
                                .DownloadStatus = Left("Error occurred", 255)
                                If fileProgressUpdate.DownloadManagerError.HasValue Then
                                    .DownloadStatus = Left("Download completed with error (" & fileProgressUpdate.DownloadManagerError.ToString & ")", 255)
                                End If

                        End Select
                    End With
                    functReturnValue = True
                End If
            End If

        Catch ex As Exception
            functReturnValue = False
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functReturnValue
    End Function

    ''' <summary>
    ''' Builds a summary such as "Download Completed &amp; Activated" (TransferToDevice, success,
    ''' activation on) or "Upload Completed". The activation suffix is added only for downloads. A
    ''' command state not in the list leaves just the direction word with its trailing space, and
    ''' other tool modes give no direction word.
    ''' </summary>
    Friend Function GetDownloadStatus(ByVal commandState As Integer, ByVal toolMode As EnuToolMode, ByVal activateAfterTransfer As Boolean) As String
        Dim functReturnValue As String = ""
        Try
            Select Case toolMode
                Case EnuToolMode.TransferToDevice
                    functReturnValue = "Download "
                Case EnuToolMode.TransferToComputer
                    functReturnValue = "Upload "
            End Select
            Select Case commandState
                Case DownloadMgrResultCode.Successful
                    functReturnValue &= "Completed" & IIf(activateAfterTransfer And toolMode = EnuToolMode.TransferToDevice, " & Activated", "").ToString
                Case DownloadMgrResultCode.UnkownError
                    functReturnValue &= "Failed"
                Case DownloadMgrResultCode.Aborted
                    functReturnValue &= "Aborted"
                Case DownloadMgrResultCode.NoValueSuccessful
                    functReturnValue &= "- No data available"
            End Select

        Catch ex As Exception
            functReturnValue = ""
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functReturnValue
    End Function

    ''' <summary>
    ''' Replaces the characters \ / : * ? " &lt; &gt; with "-", so "AHU/1:A" gives "AHU-1-A".
    ''' UpdateDeviceListRow uses it to build CAF file names from device names.
    ''' </summary>
    Friend Function ReplaceInvalidFileCharacters(ByVal value As String) As String
        Dim functReturnValue As String = ""
        Try
            functReturnValue = Replace(value, "\", "-")
            functReturnValue = Replace(functReturnValue, "/", "-")
            functReturnValue = Replace(functReturnValue, ":", "-")
            functReturnValue = Replace(functReturnValue, "*", "-")
            functReturnValue = Replace(functReturnValue, "?", "-")
            functReturnValue = Replace(functReturnValue, """", "-")
            functReturnValue = Replace(functReturnValue, "<", "-")
            functReturnValue = Replace(functReturnValue, ">", "-")

        Catch ex As Exception
            functReturnValue = "ERROR"
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return functReturnValue
    End Function

    ''' <summary>
    ''' Checks a file name or full path, creating the folder when it is missing. The part after the
    ''' last backslash must be non-blank and free of the characters in Path.GetInvalidFileNameChars,
    ''' and a bare name then passes. For "C:\Data\x.caf" the folder part is "C:\Data\" and the name
    ''' "x.caf".
    ''' </summary>
    Public Function IsValidFileNameOrPath(ByVal name As String) As Boolean
        ' Determines if the name is Nothing.

        If name Is Nothing Then
            Return False
        End If

        ' Determines if there is an illegal character in the name.
        Dim ipos As Integer = InStrRev(name, "\")
        Dim path As String = Mid(name, 1, ipos)
        Dim WithOut_Path_File As String = Mid(name, ipos + 1)

        If Trim(WithOut_Path_File) = "" Then
            Return False
        End If

        For Each badChar As Char In System.IO.Path.GetInvalidFileNameChars
            If InStr(WithOut_Path_File, badChar) > 0 Then
                Return False
            End If
        Next

        If path = "" Then
            'This is truly  Input FIle name
            Return True

        End If

        'Path contains double backslas
        If InStr(path, "\\") > 0 Then
            ' A folder part containing "\\" anywhere is rejected, which includes paths that begin
            ' with two backslashes.
            Return False
        End If

        For Each badChar As Char In System.IO.Path.GetInvalidPathChars
            If InStr(path, badChar) > 0 Then
                Return False
            End If
        Next

        ' The check has a side effect: a folder that does not exist is created, and the result is
        ' False only if creating it fails.
        If Not Directory.Exists(path) Then
            Try
                Directory.CreateDirectory(path)
            Catch
                Return False
            End Try
        End If
        Return True
    End Function


    ''' <summary>
    ''' One-time conversion of the reference data file. The marker file "&lt;name&gt;.cnv1" is a
    ''' copy of the file taken before the conversion, and once it exists later runs skip the
    ''' conversion. Each host row gets port 80 when IsHTTP is set and 443 otherwise, the standard
    ''' HTTP and HTTPS ports, and the file is rewritten.
    ''' </summary>
    Friend Sub CheckRefDBConversion()
        Dim ConversionNotRequired As Boolean
        Try
            ConversionNotRequired = File.Exists(pRefData_Filename & ".cnv1")

            If Not ConversionNotRequired Then
                ' The marker is written before any change, so a failure later in the conversion is
                ' not retried on the next start, and the copy keeps the unconverted data.
                FileCopy(pRefData_Filename, pRefData_Filename & ".cnv1")

                pRefData_DS.ReadXml(pRefData_Filename)

                If pRefData_DS.tHost.Rows.Count > 0 Then
                    'rows exist

                    For Each thostRow As RefData_DS.tHostRow In pRefData_DS.tHost.Rows
                        If thostRow.IsHTTP Then
                            thostRow.Port = 80
                        Else
                            thostRow.Port = 443
                        End If

                    Next

                    pRefData_DS.tHost.AcceptChanges()

                    pRefData_DS.WriteXml(pRefData_Filename)

                    ' pRefData_DS is left empty after the write, so its data must be read again
                    ' from the file before use. With no host rows the file is not rewritten and
                    ' pRefData_DS keeps the data just read.
                    pRefData_DS.Clear()

                End If
            End If

        Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

#End Region

End Module
