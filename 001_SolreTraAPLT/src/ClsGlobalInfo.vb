Option Strict On
Option Explicit On
Imports System.IO
Imports Microsoft.VisualBasic.FileIO
Imports System.Xml
''' <summary>
''' Holds application-wide settings (title, name, image list, debug and admin flags, default
''' folders) and builds the per-user, all-users and settings-file paths from them; AppName writes
''' pAppName, which both app-data path methods read.
''' </summary>
Public Class ClsGlobalInfo
    Private mobjImageList As System.Windows.Forms.ImageList
    Private mblnIsDebugMode As Boolean
    Private m_IsAdminMode As Boolean

    ''' <summary>
    ''' Starts with no image list and both flags off. The three Blank paths point under My
    ''' Documents\APLT and can be overwritten later through their properties.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        mobjImageList = Nothing
        mblnIsDebugMode = False
        m_IsAdminMode = False
        ' These folders are only named here, not created.
        Me.BlankExportPath = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\APLT\Export"
        Me.BlankImportPath = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\APLT\Import"
        Me.BlankUploadPath = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\APLT\Upload"
    End Sub

#Region "Public Properties"

    Friend ReadOnly Property AppTitle() As String
        Get
            Dim strTemp As String = My.Application.Info.Title & " v" & My.Application.Info.Version.ToString
            If mblnIsDebugMode = True Then strTemp += " <<DEBUG MODE>>"

            Return strTemp
        End Get
    End Property

    ''' <summary>
    ''' Changing this moves the folders returned by CurrentUsersAppPath and AllUsersAppPath, and so
    ''' the file returned by IniXMLFilename.
    ''' </summary>
    Friend Property AppName() As String
        Get
            Return pAppName
        End Get
        Set(ByVal Value As String)
            pAppName = Value
        End Set
    End Property

    Friend ReadOnly Property AppPath() As String
        Get
            Return My.Application.Info.DirectoryPath
        End Get
    End Property

    Friend Property ImageList() As System.Windows.Forms.ImageList
        Get
            Return mobjImageList
        End Get
        Set(ByVal Value As System.Windows.Forms.ImageList)
            mobjImageList = Value
        End Set
    End Property

    ''' <summary>
    ''' Within this class the flag only changes the text of AppTitle.
    ''' </summary>
    Friend Property IsDebugMode() As Boolean
        Get
            Return mblnIsDebugMode
        End Get
        Set(ByVal Value As Boolean)
            mblnIsDebugMode = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored only; nothing in this class reads it.
    ''' </summary>
    Friend Property IsAdminMode As Boolean
        Get
            Return m_IsAdminMode
        End Get
        Set(value As Boolean)
            m_IsAdminMode = value
        End Set
    End Property

    Friend Property BlankExportPath As String

    Friend Property BlankImportPath As String

    Friend Property BlankUploadPath As String

#End Region 'Public Properties

#Region "Private Methods"

    ''' <summary>
    ''' Drops the last two backslash-separated segments of the per-user application data path, then
    ''' appends AppName; for example "C:\Data\A\B\C" becomes "C:\Data\A", then "C:\Data\A\Tool" when
    ''' AppName is Tool.
    ''' </summary>
    Friend Function CurrentUsersAppPath() As String
        Dim mtypPath As String = ""
        Try
            mtypPath = My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData

            'Strip off excess path stuff
            Dim mintPos As Integer
            Dim mintLen As Integer = mtypPath.Length
            ' Scans backwards and stops at position 3, so a backslash in the first two characters
            ' is never cut. A path with no later backslash stays unchanged. "C:\Data" becomes
            ' "C:".
            For mintPos = mintLen To 3 Step -1
                If Mid(mtypPath, mintPos, 1) = "\" Then
                    mtypPath = Microsoft.VisualBasic.Left(mtypPath, mintPos - 1)
                    Exit For
                End If
            Next

            ' Second pass over the already shortened string removes one more segment.
            mintLen = mtypPath.Length
            For mintPos = mintLen To 3 Step -1
                If Mid(mtypPath, mintPos, 1) = "\" Then
                    mtypPath = Microsoft.VisualBasic.Left(mtypPath, mintPos - 1)
                    Exit For
                End If
            Next

            ' With an empty AppName the bare parent folder is returned.
            If pAppName.Length > 0 Then mtypPath += "\" & pAppName

        Catch ex As Exception
            ' Errors are reported without rethrowing, and the path as built so far is returned.
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

        Return mtypPath
    End Function

    ''' <summary>
    ''' Same two-segment trimming as CurrentUsersAppPath, applied to the all-users application data
    ''' folder.
    ''' </summary>
    Friend Function AllUsersAppPath() As String
        Dim mtypPath As String = ""
        Try
            mtypPath = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData

            'Strip off excess path stuff
            Dim mintPos As Integer
            Dim mintLen As Integer = mtypPath.Length
            For mintPos = mintLen To 3 Step -1
                If Mid(mtypPath, mintPos, 1) = "\" Then
                    mtypPath = Microsoft.VisualBasic.Left(mtypPath, mintPos - 1)
                    Exit For
                End If
            Next

            mintLen = mtypPath.Length
            For mintPos = mintLen To 3 Step -1
                If Mid(mtypPath, mintPos, 1) = "\" Then
                    mtypPath = Microsoft.VisualBasic.Left(mtypPath, mintPos - 1)
                    Exit For
                End If
            Next

            ' If pAppName is Nothing, reading Length throws, and the catch returns the trimmed
            ' path with no name appended.
            If pAppName.Length > 0 Then mtypPath += "\" & pAppName

        Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

        Return mtypPath
    End Function

    ''' <summary>
    ''' The folder is created as a side effect. Any failure, or an unmatched PathType, yields an
    ''' empty string.
    ''' </summary>
    Friend Function IniXMLFilename(Optional PathType As EnuPathType = EnuPathType.CurrentUserAppPath) As String
        Dim mstrIniXMLPath As String = ""
        Try
            ' Only the two app-data choices pass through the trimming methods. AppPath is the
            ' executable's own folder and is used as it stands.
            Select Case PathType
                Case EnuPathType.CurrentUserAppPath
                    mstrIniXMLPath = CurrentUsersAppPath()
                Case EnuPathType.AllUsersAppFolder
                    mstrIniXMLPath = AllUsersAppPath()
                Case EnuPathType.ApplicationPath
                    mstrIniXMLPath = AppPath
            End Select

            If String.IsNullOrEmpty(mstrIniXMLPath) = False Then
                ' A path of three characters or fewer, such as "C:\", is returned unchanged. No
                ' folder is created and no file name is appended.
                If mstrIniXMLPath.Length > 3 Then

                    ' CreateDirectory also creates any missing parent folders. A failure such as
                    ' denied access lands in the catch, which empties the result.
                    If System.IO.Directory.Exists(mstrIniXMLPath) = False Then System.IO.Directory.CreateDirectory(mstrIniXMLPath)

                    ' For example "C:\ProgramData\Tool" becomes
                    ' "C:\ProgramData\Tool\InitialSettings.xml".
                    mstrIniXMLPath = mstrIniXMLPath & "\InitialSettings.xml"
                End If
            End If
        Catch ex As Exception
            mstrIniXMLPath = ""

            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

        Return mstrIniXMLPath
    End Function

    ''' <summary>
    ''' Returns an empty string if the all-users folder lookup fails.
    ''' </summary>
    Friend Function TemplatePath() As String
        Dim mtxtTmpPath As String
        Try
            ' Built from pInitSettings.GetAllUsersAppFolder rather than this class's
            ' AllUsersAppPath, so the two can differ. The Templates folder is not created here.
            mtxtTmpPath = pInitSettings.GetAllUsersAppFolder() & "\Templates"
        Catch ex As Exception
            mtxtTmpPath = ""
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try
        Return mtxtTmpPath
    End Function

#End Region 'Private Methods

End Class
