' Holds the numeric error codes used across the program and the central error routine.
' ErrorHandler may show a modal dialog with the class, method and message. Through shared globals,
' the user can suppress further dialogs for a set number of minutes. The entry is then written
' through ModErrorLog.WriteError.
Option Compare Text

Public Class ClsError

  ''' <summary>
  ''' Zero means success and the other codes are negative, grouped by range: -99 and -999 general,
  ''' -10xx file, -11xx value and content checks, and -20xx device communication, with the last two
  ''' paired with message strings.
  ''' </summary>
  Friend Const ERR_NoError As Integer = 0
  Friend Const ERR_Init As Integer = -99
  Friend Const ERR_Generic As Integer = -999

  Friend Const ERR_Filename_Blank As Integer = -1001
  Friend Const ERR_File_Missing As Integer = -1002

  Friend Const ERR_Blank_Value As Integer = -1101
  Friend Const ERR_Not_Numeric As Integer = -1102
  Friend Const ERR_Not_Byte As Integer = -1103
  Friend Const ERR_Not_Unique As Integer = -1104
  Friend Const ERR_CAF_Incompatible As Integer = -1105
  Friend Const ERR_CAF_InvalidChars As Integer = -1115
  Friend Const ERR_XML_Invalid As Integer = -1106
  Friend Const ERR_CAF_Obj_Not_Found As Integer = -1111
  Friend Const ERR_CAF_Obj_Prop_Not_Found As Integer = -1112

  Friend Const ERR_NO_RESPONSE As Integer = -2001
  Friend Const ERR_NO_RESPONSE_MSG As String = "ERROR_NO_RESPONSE_MESSAGE"
  Friend Const ERR_COMM_W_DEV As Integer = -2002
  Friend Const ERR_COMM_W_DEV_MSG As String = "ERROR_COMMUNICATING_WITH_DEVICE"


  '----------------------------------------------------------------
  Friend Sub ErrorHandler(ByVal ClassReference As String,
                          ByVal MethodName As String,
                          ByVal ErrMessage As String,
                          Optional ByVal ShowError As Boolean = False)

    Try
      Dim LogFilePath As String = GetFileNamePath()

      ' The dialog appears only when ShowError is requested or in debug mode, and then only if
      ' errors are not hidden or the hide period has passed.
      If ShowError Or (p_DebugMode = True) Then
        If (p_ShowErrors = True) OrElse (p_ShowErrors = False And Now > p_HideErrorsUntil) Then
          Dim frmShowError As New frmShowError

          ' Display error message (to the user)
          frmShowError.RichTextBox_Message.Text = "An error occured in:" & vbNewLine &
                                                 "Class: " & ClassReference & vbNewLine &
                                                 "Proc: " & MethodName & vbNewLine & vbNewLine &
                                                 "Error message:" & vbNewLine &
                                                 ErrMessage
          frmShowError.CheckBox_HideErrors.Checked = False

          ' Display error message and hide others for x minutes if user requested so
          frmShowError.ShowDialog()
          ' Ticking the box hides dialogs until now plus p_ErrHideTimeMinutes; with 10 minutes,
          ' ticking at 12:00 suppresses them until 12:10. Otherwise, showing resumes once that
          ' time has passed.
          If frmShowError.CheckBox_HideErrors.Checked Then
            p_ShowErrors = False
            p_HideErrorsUntil = DateAdd(DateInterval.Minute, p_ErrHideTimeMinutes, Now)
          Else
            If p_HideErrorsUntil < Now Then p_ShowErrors = True
          End If
          frmShowError.Dispose()
        End If
      End If

      ' Entry to error logging file
      ModErrorLog.WriteError(ClassReference, MethodName, ErrMessage)

    Catch ex As Exception
      ' If anything before or inside the log write throws, this box shows the original details so
      ' they are not lost; a throw before the write means no log entry is made.
      MsgBox("Error while handling the Error-Event!" & vbNewLine & vbNewLine &
             "This was the original content:" & vbNewLine &
             ClassReference & vbNewLine &
             MethodName & vbNewLine &
             ErrMessage, MsgBoxStyle.Critical)
    End Try

  End Sub

  '----------------------------------------------------------------

End Class
