#Region "---------------> Imports <---------------"
Imports System.Reflection
Imports System.Windows.Forms.ListView
Imports SolreTra.Garvevex.BasicServices
Imports SolreTra.Garvevex.DiscoveryInfo
Imports SolreTra.RegEntry
Imports SolreTra.Tools.Garvevex.Constants
Imports SolreTra.Tools.Garvevex.DeviceMessaging
Imports SolreTra.Tools.Garvevex.DeviceMessaging.Values
Imports SolreTra.Tools.Garvevex.DeviceMessaging.Soap
Imports SolreTra.Tools.Garvevex.DeviceMessaging.Soap.Http
Imports SolreTra.Tools.Garvevex.Modeling.Control
Imports SolreTra.Tools.Packaging.Bundles.Bundle
Imports SolreTra.Tools.Translations
Imports Serilog
#End Region

Partial Public Class FrmDeviceList
    Inherits System.Windows.Forms.Form

#Region "---------------> Events <---------------"

#Region "========> Form followed event <========="
#End Region

#End Region

#Region "---------------> Properties <---------------"
    ''' <summary>
    ''' EnableNextButton only produces flags for steps 1 and 2. Any other value leaves the default
    ''' string.
    ''' </summary>
    Friend Property CurrentStep As Integer

#End Region

#Region "---------------> service methods <---------------"

#Region "========> Form initialization <========="

    ''' <summary>
    ''' This function will init the form. please call it after set the form
    ''' parent
    ''' </summary>
    ''' <param name="parentObj">tabpage used as the form parent</param>
    Friend Overloads Sub InitForm(ByRef parentObj As TabPage, Optional ByVal refreshDueToLocale As Boolean = False)
        Try

            ' On a locale refresh this method does nothing. The grid headers are translated
            ' elsewhere, so the layout is not reparented a second time.
            If refreshDueToLocale Then
                'grid headers translation handled in from FrmMain_LocalChanged vis ModLocale.UpdateAppObjectsDesc
            Else
                '########################################################
                'SET DEFAULTS
                '########################################################
                tlpMain.Visible = False

                'change the parent of the form
                tlpMain.Parent = parentObj

                'set the form to fill the space of the tabpage
                tlpMain.Dock = DockStyle.Fill

                'make the form visible
                tlpMain.Visible = True

                'LOAD COMBO BOX
                Call LoadViewCombo(False)

                'this should be off by default
                tsdUtility.Visible = False

                'GRID: add space to row header because we show needed map point in input mode
                dgvMain.RowHeadersWidth = 25

                'this resizes the column headers height to fit their contents.
                dgvMain.AutoResizeColumnHeadersHeight()

                'de-select row
                dgvMain.ClearSelection()

                ' Download status and load action columns start hidden, and the delete/get-info
                ' button starts disabled, until a later step changes them.
                ShowDownloadStatusColumn(False)
                ShowLoadActionDisplayColumn(False)
                EnableDeleteGetDeviceInfoButton(False)

            End If
        Catch ex As Exception
            'if error occurs then show the error message.
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

#End Region

#Region "========> Form Cleaning <========="

    '''<summary>
    ''' this sub will initial variables in the form.
    ''' form should be cleared before discovery procss is started
    ''' </summary>
    '''<remarks></remarks>
    Friend Sub InitValue()
        Try
            ' The saved setting is used directly as the combo index, so it must be within the item
            ' count. An index out of range throws and is passed to ErrHnd, and the lines after it
            ' do not run.
            TscIncludeFirmware.SelectedIndex = pInitSettings.IncludeFirmware
            ' The button is checked only for the never-multicast preference (0). Every other preference
            ' leaves it unchecked.
            tsbNeverMulticast.Checked = pInitSettings.TransferPreference = 0

            'init device list
            p_DeviceList.Clear()
            Utils_DS.DeviceList.Clear()
            ' This keeps the same header width InitForm sets, so the row header still has room to
            ' show needed map points.
            dgvMain.RowHeadersWidth = 25
            dgvMain.TopLeftHeaderCell.ErrorText = String.Empty

        Catch ex As Exception
            'if error occurs then show the error message.
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

#End Region

#Region "========> Form default entrances and exits <========="

    ''' <summary>
    ''' this function will return value for ArrNextButtonEnabledList. It represents if Next button should enabled
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function EnableNextButton() As String
        Dim enableControls As String = "--------"

        Try
            Dim deviceSelected As Boolean = False
            ' The grid is only scanned in steps 1 and 2, because no other step uses the selection.
            ' The loop stops at the first row whose Selected cell reads true.
            If CurrentStep = 1 Or CurrentStep = 2 Then
                If dgvMain IsNot Nothing AndAlso dgvMain.Rows.Count > 0 Then
                    For Each row As DataGridViewRow In dgvMain.Rows
                        If GetBln(row.Cells(dgvMain_Selected.Name).Value, False, False) Then
                            deviceSelected = True
                            Exit For
                        End If
                    Next
                End If
            End If

            ' IIf returns Object, so ToString is needed before the flag can be joined into the
            ' string.
            Dim ControlValue As String = IIf(deviceSelected = True, "Y", "N").ToString()

            ' Each character is a Y/N flag for one wizard button, in order. Steps other than 1 and
            ' 2 keep the "--------" default. With a row checked, step 1 gives "YYNYNN" and step 2
            ' gives "YNYYYY". With none checked, they give "YNNYNN" and "YNNYNN".
            Select Case CurrentStep
                Case 1 ' XXXX / XX_
                    enableControls = "Y" + ControlValue + "NYNN"
                Case 2 ' _XXXX_XX
                    enableControls = "YN" + ControlValue + "Y" + ControlValue + ControlValue
                Case Else
                    Exit Select
            End Select

        Catch ex As Exception
            ' On any error every button is reported as disabled, so the wizard cannot move on from
            ' a failed check.
            enableControls = "NNNNNNNN"
            'if error occurs then show the error message.
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

        Return enableControls
    End Function

#End Region

    ''' <summary>
    ''' used to change the bindingsource's filter
    ''' </summary>
    ''' <param name="value">the filter value</param>
    ''' <remarks></remarks>
    Friend Sub SetBindingSourceFilter(ByVal value As String)
        Try
            ' The filter is always set before the grid is rebound. An empty or null filter binds
            ' the grid to the BindingSource itself. Any other filter binds it to the
            ' BindingSource's List.
            If String.IsNullOrEmpty(value) Then
                DeviceList_BS.Filter = value
                dgvMain.DataSource = DeviceList_BS
            Else
                DeviceList_BS.Filter = value
                dgvMain.DataSource = DeviceList_BS.List
            End If

            'refresh the grid
            tlpMain.Focus()
            ' Focus moves to the panel and then back to the grid before the repaint.
            dgvMain.Focus()
            dgvMain.Refresh()
        Catch ex As Exception
            'if error occurs then show the error message.
            ErrHnd(MethodBase.GetCurrentMethod().ReflectedType.FullName, MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub


#End Region


End Class
