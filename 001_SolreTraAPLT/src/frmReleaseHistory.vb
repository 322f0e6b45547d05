' Loads a rich-text release history from the application folder into the form's text box, then
' records the running application version under the current user's registry key as the release
' history shown. The load handler runs these two steps in order, and each step catches and reports
' its own errors through ErrHnd without rethrowing.
Imports System.IO

''' <summary> Release History Form </summary>
Public Class FrmReleaseHistory

    Private Function InitForm() As Integer

        ' -99 is the result when no exception occurs, whether or not the file exists; -999 marks a
        ' caught exception.
        InitForm = -99
        Try
            Dim sAppPath As String = pGlobalInfo.AppPath
            Dim sFileName As String = sAppPath & "\ReleaseHistory.rtf"
            ' A missing file leaves the text box empty and raises no error.
            If (File.Exists(sFileName)) Then
                rtbMain.LoadFile(sFileName)
            End If
        Catch ex As Exception
            InitForm = -999
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName,
                System.Reflection.MethodInfo.GetCurrentMethod().Name,
                ex.Message, False)
        End Try

    End Function

    Private Sub SetShownReleaseHistoryKey()

        Try
            Dim sKeyPath As String = "Software\SolreTra\APLT"
            ' The key is opened only to test whether it exists, and the handle from CreateSubKey
            ' is closed at once.
            Using oExistingKey As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey(sKeyPath)
                If oExistingKey Is Nothing Then
                    My.Computer.Registry.CurrentUser.CreateSubKey(sKeyPath).Close()
                End If
            End Using
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\" & sKeyPath,
                                          "ShownReleaseHistory", My.Application.Info.Version.ToString)
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName,
                        System.Reflection.MethodInfo.GetCurrentMethod().Name,
                        ex.Message, False)
        End Try

    End Sub

    Private Sub FrmReleaseHistory_Load(sender As Object, e As EventArgs) Handles Me.Load

        Try
            ' The return value is ignored, so the version is recorded even if the file failed to
            ' load.
            InitForm()
            SetShownReleaseHistoryKey()
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName,
                    System.Reflection.MethodInfo.GetCurrentMethod().Name,
                    ex.Message, False)
        End Try

    End Sub

End Class
