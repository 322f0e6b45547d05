' Builds log file paths under the current user's application data folder and appends error records
' to Error.log, one line per error. Each record has four fields joined by a fixed separator.
' WriteError runs a size check first, which on its first call in a process trims an oversized log
' down to its last 100 lines, then formats the record and appends it. The path functions recompute
' the folder on every call and create it when missing. Failures in the path, size and write
' routines are shown in message boxes rather than written to the log.
Imports System.IO
Imports System.Text.RegularExpressions

Module ModErrorLog
#Region "Const"
    ''' <summary>
    ''' This multi-character separator goes between the timestamp, class, method and message fields
    ''' of each record.
    ''' </summary>
    Private Const VALUESEPARATOR As String = "<<;>>"
#End Region

#Region "Variables"
    ''' <summary>
    ''' Set by the first CheckFileSize call in a process, so the size check and trim happen at most
    ''' once per run.
    ''' </summary>
    Friend m_CheckedLogFileSize As Boolean = False
    Friend p_ShowErrors As Boolean = True
    ''' <summary>
    ''' The hide period defaults to one minute, and p_HideErrorsUntil starts at the time the module
    ''' is initialized.
    ''' </summary>
    Friend p_ErrHideTimeMinutes As Integer = 1
    Friend p_HideErrorsUntil As Date = Now
#End Region

#Region "Friend functions"
    ''' <summary>
    ''' Strips the last two segments from the application-data path by scanning backwards for a
    ''' backslash, then appends the app name and Logs. For example, C:\A\B\C\D becomes C:\A\B and
    ''' then C:\A\B\&lt;app&gt;\Logs.
    ''' </summary>
    Friend Function GetErrorLogPath() As String
        Dim retPath As String = ""
        Try
            retPath = My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData
            ' When no backslash is found at index 3 or later, the path is left unchanged by this
            ' pass.
            For i As Integer = retPath.Length To 3 Step -1
                If Mid$(retPath, i, 1) = "\" Then
                    retPath = Left(retPath, i - 1)
                    Exit For
                End If
            Next
            For i As Integer = retPath.Length To 3 Step -1
                If Mid$(retPath, i, 1) = "\" Then
                    retPath = Left(retPath, i - 1)
                    Exit For
                End If
            Next
            ' With an empty app name the trimmed folder itself is used, without a Logs subfolder.
            ' A Nothing app name throws, and the function returns an empty string.
            If pAppName.Length > 0 Then
                retPath = retPath & "\" & pAppName & "\Logs"
            End If
            If Not Directory.Exists(retPath) Then
                Directory.CreateDirectory(retPath)
            End If
        Catch ex As Exception
            retPath = ""
            MsgBox(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName & _
                   vbNewLine & System.Reflection.MethodBase.GetCurrentMethod.Name & _
                   vbNewLine & vbNewLine & _
                   "Error while building the logs path:" & vbNewLine & ex.Message, MsgBoxStyle.Critical)
        End Try
        Return retPath
    End Function

    ''' <summary>
    ''' Each call recomputes the path through GetErrorLogPath, which already creates the folder, and
    ''' then checks the file's folder again.
    ''' </summary>
    Friend Function GetFileNamePath() As String
        Dim retfileName As String = ""
        Try
            retfileName = GetErrorLogPath() & "\Error.log"
            If Not Directory.Exists(GetPath(retfileName)) Then
                Directory.CreateDirectory(GetPath(retfileName))
            End If
        Catch ex As Exception
            retfileName = ""
            MsgBox(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName & _
                   vbNewLine & System.Reflection.MethodBase.GetCurrentMethod.Name & _
                   vbNewLine & vbNewLine & _
                   "Error while building the ErrorLog filename:" & vbNewLine & ex.Message, MsgBoxStyle.Critical)
        End Try
        Return retfileName
    End Function

    ''' <summary>
    ''' Follows the same pattern as GetFileNamePath for a separate log file in the same folder, and
    ''' the PackageData and Multicast variants below do the same.
    ''' </summary>
    Friend Function GetLicenseDatatableLogFilename() As String
        Dim rtnFilename As String = ""
        Try
            rtnFilename = GetErrorLogPath() & "\LicenseDatatable.log"
            If Not Directory.Exists(GetPath(rtnFilename)) Then
                Directory.CreateDirectory(GetPath(rtnFilename))
            End If
        Catch ex As Exception
            rtnFilename = ""
            MsgBox(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName & _
                   vbNewLine & System.Reflection.MethodBase.GetCurrentMethod.Name & _
                   vbNewLine & vbNewLine & _
                   "Error while building the License Datatable log filename:" & vbNewLine & ex.Message, MsgBoxStyle.Critical)
        End Try
        Return rtnFilename
    End Function

    Friend Function GetPackageDataLogFilename() As String
        Dim rtnFilename As String = ""
        Try
            rtnFilename = GetErrorLogPath() & "\PackageData.log"
            If Not Directory.Exists(GetPath(rtnFilename)) Then
                Directory.CreateDirectory(GetPath(rtnFilename))
            End If
        Catch ex As Exception
            rtnFilename = ""
            MsgBox(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName & _
                   vbNewLine & System.Reflection.MethodBase.GetCurrentMethod.Name & _
                   vbNewLine & vbNewLine & _
                   "Error while building the License Datatable log filename:" & vbNewLine & ex.Message, MsgBoxStyle.Critical)
        End Try
        Return rtnFilename
    End Function

    Friend Function GetMulticastLogFilename() As String
        Dim rtnFilename As String = ""
        Try
            rtnFilename = GetErrorLogPath() & "\Multicast.log"
            If Not Directory.Exists(GetPath(rtnFilename)) Then
                Directory.CreateDirectory(GetPath(rtnFilename))
            End If
        Catch ex As Exception
            rtnFilename = ""
            MsgBox(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName & _
                   vbNewLine & System.Reflection.MethodBase.GetCurrentMethod.Name & _
                   vbNewLine & vbNewLine & _
                   "Error while building the Multicast log filename:" & vbNewLine & ex.Message, MsgBoxStyle.Critical)
        End Try
        Return rtnFilename
    End Function
#End Region

#Region "Friend Subs"
    ''' <summary>
    ''' Trims Error.log once it has reached 1,000,000 bytes by reading all lines, deleting the file
    ''' and appending back the last 100 lines one at a time.
    ''' </summary>
    Private Sub CheckFileSize()
        Try
            If m_CheckedLogFileSize Then Exit Sub

            Dim Filename As String = GetFileNamePath()
            ' The flag is set before the existence and size tests, so a log that crosses the limit
            ' later in the same run is not trimmed until the next run.
            m_CheckedLogFileSize = True

            If Not My.Computer.FileSystem.FileExists(Filename) Then Exit Sub

            If My.Computer.FileSystem.GetFileInfo(GetFileNamePath()).Length < 1000000 Then Exit Sub

            Dim Zeilen As String() = File.ReadAllLines(Filename)

            My.Computer.FileSystem.DeleteFile(Filename)

            ' Math.Max keeps the start at 0 for files with few lines. With 2,500 lines, indexes
            ' 2400 to 2499 are rewritten, while a 40-line file keeps all 40.
            For I As Integer = Math.Max(0, Zeilen.Length - 100) To Zeilen.Length - 1
                My.Computer.FileSystem.WriteAllText(Filename, Zeilen(I) & vbNewLine, True)
            Next
        Catch ex As Exception
            MsgBox(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName & _
                    vbNewLine & System.Reflection.MethodBase.GetCurrentMethod.Name & _
                    vbNewLine & vbNewLine & _
                    "Error while checking LogFile size:" & vbNewLine & ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Friend Sub WriteError(ByVal ClassRef As String, ByVal MethodName As String, ByVal ErrorMsg As String)
        Dim ErrorLine As String
        Try
            ' The size check comes first so the new record is appended to the already trimmed file
            ' instead of being cut away by it.
            CheckFileSize()
            ErrorLine = CreateErrorLine(ClassRef, MethodName, ErrorMsg)
            ' Appends to the existing file and creates it if absent.
            My.Computer.FileSystem.WriteAllText(GetFileNamePath(), ErrorLine, True)
        Catch ex As Exception
            MsgBox(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName & _
                   vbNewLine & System.Reflection.MethodBase.GetCurrentMethod.Name & _
                   vbNewLine & vbNewLine & _
                   "Error while writing an Error:" & vbNewLine & ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Function CreateErrorLine(ByVal ClassRef As String, _
                                      ByVal MethodName As String, _
                                      ByVal ErrorMsg As String) As String
        Dim retLine As String = ""
        Try
            ' Line breaks in the message become the literal text \r\n, since neither Visual Basic
            ' strings nor Regex replacement strings treat these as escapes, so a record stays on
            ' one line. For example, a CR LF pair between a and b becomes "a \r\n b", while a lone
            ' LF left for the second pass becomes "a\r\nb".
            Dim that As String = Regex.Replace(ErrorMsg, "((\r\n)|(\n\r))", " \r\n ")
            that = Regex.Replace(that, "\r|\n", "\r\n")
            ' The record layout is a timestamp in yyyyMMdd HHmmss form, then class, method and
            ' message, separated by VALUESEPARATOR and ended by a newline.
            retLine = Now.ToString("yyyyMMdd HHmmss") & VALUESEPARATOR
            retLine = retLine & ClassRef & VALUESEPARATOR
            retLine = retLine & MethodName & VALUESEPARATOR
            retLine = retLine & that & vbNewLine
        Catch ex As Exception
            MsgBox(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName & _
                   vbNewLine & System.Reflection.MethodBase.GetCurrentMethod.Name & _
                   vbNewLine & vbNewLine & _
                   "Error while creating the string for the ErrorLog-File:" & vbNewLine & ex.Message, MsgBoxStyle.Critical)
        End Try
        ' If formatting fails before retLine is built, the empty string is returned and WriteError
        ' appends nothing.
        Return retLine
    End Function

    ''' <summary>
    ''' Shows a fixed message box to the user without logging anything itself. Only a failure of the
    ''' message box goes to ErrHnd.
    ''' </summary>
    Friend Sub ShowGenericErrorMessage()
        Try
            MsgBox("Ops ... something went wrong during the last action!", MsgBoxStyle.Critical, "Application Error")
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, False)
        End Try
    End Sub
#End Region

End Module
