Imports System.ComponentModel
Imports Serilog

''' <summary>
''' FrmHostDefinition Class
''' 
''' Description: GUI for managing the host name / IP address list
''' </summary>
Public Class FrmHostDefinition

    ''' <summary>Indicates if the ui has been translated</summary>
    Private _isTranslated As Boolean = False

    ''' <summary> Selected Grid Row </summary>
    Private _selectedGridRow As RefData_DS.tViewRow = Nothing

    ''' <summary> Event handler for when the list of host at program level change </summary>
    Public Event HostList_Changed()


#Region "Contructor"
    ''' <summary>
    ''' Class constuctor
    ''' </summary>
    ''' <remarks></remarks>
    ''' <history>
    ''' </history>
    Friend Sub New()

        ' This call is required by the Windows Form Designer.
        Try
            InitializeComponent()
            TranslateUI()

            ' Load into the form's own dataset, not the program-level one, so grid edits stay
            ' local until OK saves them. Clear first so rows are never duplicated. If pRefData_DS
            ' is Nothing, the grid starts empty.
            If Not (pRefData_DS Is Nothing) Then
                Me.RefData_DS.Clear()
                Me.RefData_DS.Merge(pRefData_DS)
            End If

        Catch ex As Exception
            ' Errors are logged and the form still opens, possibly with an empty grid.
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

        ' Add any initialization after the InitializeComponent() call.

    End Sub
#End Region

#Region "Public Functions"
    ''' <summary>
    ''' Translates the visual content depending the defined user language
    ''' </summary>
    ''' <param name="refresh"></param>
    ''' <remarks></remarks>
    ''' <history>
    ''' </history>
    Friend Sub TranslateUI(Optional ByVal refresh As Boolean = False)
        Try

            ' Passing refresh resets the flag, so the translation pass runs again.
            If refresh Then
                _isTranslated = False
            End If

            If Not _isTranslated Then
                _isTranslated = True
            End If

        Catch Ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, Ex.Message, False)
        End Try
    End Sub
#End Region

#Region "Buttons"
    ''' <summary>
    ''' Close the form and save last chenges
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' <history>
    ''' </history>
    Private Sub BtnOK_Click(sender As System.Object, _
                            e As System.EventArgs) _
                            Handles btnOK.Click
        Dim iResult As Integer
        Dim ds As RefData_DS

        Try
            ds = Me.RefData_DS

            'Db transaction
            iResult = SaveRefDataDS(ds)
            Me.RefData_DS = ds

            'Handle transaction result
            Select Case iResult
                ' Only 0 counts as success. Listeners are notified before closing so they can
                ' reload the host list.
                Case 0
                    RaiseEvent HostList_Changed()
                    Me.Close()

                ' Any nonzero result keeps the dialog open with the edits intact, so the user can
                ' retry or cancel.
                Case Else
                    MsgBox("An unexpected error occurred while the program was saving the data.", _
                           MsgBoxStyle.Critical, "Program error.")
            End Select

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
            ' On an exception the form closes without raising HostList_Changed.
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Close the form without saving last changes
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' <history>
    ''' </history>
    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click


        ' Unsaved edits exist only in this form's dataset and are discarded with it.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Form closing event handler
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' <history>
    ''' </history>
    Private Sub FrmHostDefinition_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            If Not _selectedGridRow Is Nothing Then _selectedGridRow = Nothing
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Grid cell content click event handler
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' <history>
    ''' </history>
    Private Sub dgvMain_CellContentClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgvMain.CellContentClick


        Try
            'Check for column index in the interval ( 0 ... the last column)
            If Not ((e.ColumnIndex < 0) Or (e.ColumnIndex >= dgvMain.Columns.Count)) Then
                'Check for row index in the interval ( 0 ... the last row)
                If Not ((e.RowIndex < 0) Or (e.RowIndex >= dgvMain.Rows.Count)) Then

                    ' Only the HTTP check box column is handled; clicks on other cells fall
                    ' through untouched.
                    Select Case dgvMain.Columns(e.ColumnIndex).Name
                        Case DgvMain_IsHTTP.Name
                            'Set check box value full disply value
                            Try
                                'Manually toggle value before commit change
                                dgvMain.Rows(e.RowIndex).Cells(DgvMain_IsHTTP.Name).Value = Not (CBool(dgvMain.Rows(e.RowIndex).Cells(DgvMain_IsHTTP.Name).Value))

                                'Commit changes
                                dgvMain.CommitEdit(DataGridViewDataErrorContexts.Commit)

                            Catch ex As Exception
                                ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, _
                                       System.Reflection.MethodBase.GetCurrentMethod().Name, _
                                       "Column: " & dgvMain.Columns(e.ColumnIndex).Name & "-> " & ex.Message, False)
                            End Try

                    End Select
                End If
            End If

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Grid cell value changed event handler
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' <history>
    ''' </history>
    Private Sub dgvMain_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles dgvMain.CellValueChanged
        Try
            ' Update the default communication port when toggling between HTTP and HTTPS.
            If Not e.ColumnIndex < 0 AndAlso Not DgvMain_IsHTTP.Index < 0 Then
                If e.ColumnIndex = DgvMain_IsHTTP.Index Then
                    ' Commit changes
                    dgvMain.CommitEdit(DataGridViewDataErrorContexts.Commit)

                    If Not e.RowIndex < 0 AndAlso e.RowIndex < dgvMain.Rows.Count Then
                        ' A Boolean True gives "True", so the uppercase compare matches it. DBNull
                        ' gives "" and falls to 443. A Nothing value throws and is logged below.
                        If dgvMain.Rows(e.RowIndex).Cells(DgvMain_IsHTTP.Name).Value.ToString().ToUpper() = "TRUE" Then
                            ' This write raises CellValueChanged again for the Port column, which
                            ' fails the index check above, so it does not recurse.
                            dgvMain.Rows(e.RowIndex).Cells(DgvMain_Port.Name).Value = 80
                        Else
                            dgvMain.Rows(e.RowIndex).Cells(DgvMain_Port.Name).Value = 443
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
    End Sub
#End Region


End Class
