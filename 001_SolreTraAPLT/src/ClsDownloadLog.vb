' Writes a plain-text, tab-separated report of a device transfer run to a Logs folder under the
' current user's application path, named DownloadLog.txt or UploadLog.txt according to the tool
' mode. Calls are expected in order. InitLogFile recreates the file with a header and records the
' start time, and TermDeviceDownloadLog appends and counts one row per device. TermImportStepLog
' then appends the count, and TermLogFile appends the finish time and total duration. Every append
' opens and closes the file and writes only if the file already exists, so nothing is logged
' before InitLogFile. The file name follows this class's ToolMode, while the header and summary
' wording follow the global p_ToolMode.
Option Compare Text
Imports System.IO

Public Class ClsDownloadLog

  Public Enum EnuDownloadLogType As Int32
    Normal = 0
    Verbose = 1
  End Enum

  Public Const LOG_FILENAME1 As String = "DownloadLog.txt"
  Public Const LOG_FILENAME2 As String = "UploadLog.txt"
  Public Const ERRSTRING_GENERIC As String = "<ERROR>"

  ''' <summary>
  ''' Supplies the application path; without it GetLogFullFilename returns an empty path and nothing
  ''' is written.
  ''' </summary>
  Private ReadOnly m_GlobalInfo As ClsGlobalInfo = Nothing
  ''' <summary>
  ''' Rows logged since the last InitLogFile; TermImportStepLog uses this count when none is passed
  ''' in.
  ''' </summary>
  Private m_DeviceDownloaded As Integer = 0
  ''' <summary>
  ''' Set by InitLogFile and read by TermLogFile for the total duration, so both must run on the
  ''' same instance.
  ''' </summary>
  Private m_ProcessStart As System.DateTime
  Private m_ProcessEnd As System.DateTime

  ''' <summary>
  ''' Normal summaries give only the device count; Verbose also adds the skipped count.
  ''' </summary>
  Public Property DownloadLogType As EnuDownloadLogType = EnuDownloadLogType.Normal

  Public ReadOnly Property ImportFilename As String = ""
	''' <summary>
	''' Bare file name. It starts as DownloadLog.txt because the default mode is TransferToDevice,
	''' and it is rewritten whenever the mode is read or set.
	''' </summary>
	Private m_LogFilename As String = LOG_FILENAME1

	Public ReadOnly Property LogFilename As String
		Get
			' Reading this property also resets the cached name from the current mode.
			If m_ToolMode = EnuToolMode.TransferToDevice Then
				m_LogFilename = LOG_FILENAME1
			Else
				m_LogFilename = LOG_FILENAME2
			End If
			Return m_LogFilename
		End Get
	End Property

	''' <summary>
	''' Cached full path used by every write; when it is empty, the write methods rebuild it first.
	''' </summary>
	Private m_LogFullFilename As String = ""

  Friend ReadOnly Property LogFullFilename As String
    Get
      ' Recomputed on every read, so reading it may create the Logs folder as a side effect.
      m_LogFullFilename = ""
      m_LogFullFilename = GetLogFullFilename()
      Return m_LogFullFilename
    End Get
  End Property


			'logfile name based on current tool mode
  Private m_ToolMode As EnuToolMode = EnuToolMode.TransferToDevice
	Friend Property ToolMode As EnuToolMode
		Get
			Return m_ToolMode
		End Get
		Set(value As EnuToolMode)
			' Changing the mode points both cached names at the other file at once. A file
			' switched to after InitLogFile has no header, and if that file does not exist it
			' receives no writes.
			m_ToolMode = value
			If m_ToolMode = EnuToolMode.TransferToDevice Then
			  m_LogFilename = LOG_FILENAME1
			Else
			  m_LogFilename = LOG_FILENAME2
			End If

      m_LogFullFilename = GetLogFullFilename()

    End Set
	End Property

	'----------------------------------------------------------------

	Public Sub New(ByRef objGlobalInfo As ClsGlobalInfo)
		Try

			Me.m_GlobalInfo = objGlobalInfo

      ' Field initialisers have already set the name and mode, so a path built here points to
      ' DownloadLog.txt until ToolMode is set.
      If Me.m_GlobalInfo IsNot Nothing Then

        If m_LogFullFilename.Length = 0 Then
          m_LogFullFilename = GetLogFullFilename()
        End If

      End If

    Catch ex As Exception
			ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
		End Try

	End Sub

	'----------------------------------------------------------------

	Public Sub InitLogFile()
		Try

			Dim txt As String = ""

			' Delete the file if it exists.
			If m_LogFullFilename.Length = 0 Then
        m_LogFullFilename = GetLogFullFilename()
      End If
			If m_LogFullFilename.Length > 0 Then
        ' Deleting first and then opening with Append gives a new, empty file for each run.
        If File.Exists(m_LogFullFilename) Then
          Kill(m_LogFullFilename)
        End If

        Dim fs As New FileStream(m_LogFullFilename, FileMode.Append, FileAccess.Write)
        Using writer As StreamWriter = New StreamWriter(fs)

          writer.Write("=======================================================================================================================" + vbCrLf)
          writer.Write("SolreTra International plc" + vbCrLf)
          writer.Write(vbCrLf)
          If p_ToolMode = EnuToolMode.TransferToDevice Then
            writer.Write("Downloaded Device(s)" + vbCrLf)
          Else
            writer.Write("Uploaded Device(s)" + vbCrLf)
          End If
          writer.Write(vbCrLf)
          writer.Write("=======================================================================================================================" + vbCrLf)
          ' The start time is taken after the banner lines are written and is kept for
          ' TermLogFile.
          m_ProcessStart = Date.Now
          If p_ToolMode = EnuToolMode.TransferToDevice Then
            writer.Write(m_ProcessStart.ToString + ": << Downloading Started >>" + vbCrLf)
          Else
            writer.Write(m_ProcessStart.ToString + ": << Uploading Started >>" + vbCrLf)
          End If
          writer.Write("=======================================================================================================================" + vbCrLf)
          ' The header columns follow the same order as the rows built in TermDeviceDownloadLog.
          txt = "Device Name    " + vbTab +
                "Model Name  " + vbTab +
                "Inst.#" + vbTab +
                "CNTLR #" + vbTab +
                If(p_ToolMode = EnuToolMode.TransferToDevice, "Downloaded Code", "Uploaded Code") + vbTab +
                "Started at     " + vbTab +
                "Finished at    " + vbTab +
                "Duration" + vbCrLf
          writer.Write(txt)

          writer.Close()

        End Using
        fs.Close()
        fs.Dispose()
        fs = Nothing

        ' The counter is reset only when a path was available.
        m_DeviceDownloaded = 0

      End If
    Catch ex As Exception
			ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
		End Try

	End Sub

	'----------------------------------------------------------------

	Friend Sub TermDeviceDownloadLog(ByVal drDeviceList As Utils_DS.DeviceListRow)

		Try

			' A null row is ignored and is not counted.
			If drDeviceList IsNot Nothing Then
				Dim txt As String = ""

				' How many blanks do I need to fill-up specification "Device Name"
				Dim Len_ As Integer = Math.Abs(8 - drDeviceList.DeviceName.Length)

				' Pads the name towards 8 characters. Because of Math.Abs, a 5-character name gets
				' 3 spaces and a 10-character name gets 2. The load action is padded the same way
				' towards 13. "HH" is the 24-hour clock, so 14:05:09 is written as 14:05:09.
				txt = drDeviceList.DeviceName + Space(Math.Abs(8 - drDeviceList.DeviceName.Length)) + vbTab +
							drDeviceList.ModelName + vbTab +
							drDeviceList.InstanceNumber.ToString + vbTab +
							drDeviceList.ControllerNumber.ToString + vbTab +
							drDeviceList.LoadActionDisplay + Space(Math.Abs(13 - drDeviceList.LoadActionDisplay.Length)) + vbTab +
							Format(drDeviceList.DownloadStartTime, "HH:mm:ss").ToString + vbTab +
							Format(drDeviceList.DownloadEndTime, "HH:mm:ss").ToString + vbTab +
							GetDurationString(drDeviceList.DownloadStartTime, drDeviceList.DownloadEndTime)

				' The row is counted before it is written, so it is counted even when
				' AppendLogMessage writes nothing because the file is missing.
				m_DeviceDownloaded += 1

				AppendLogMessage(txt)

			End If
		Catch ex As Exception
			ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
		End Try

	End Sub

	'----------------------------------------------------------------

	Friend Sub AppendLogMessage(ByVal message As String)

		Try
			' Empty messages are skipped; a null message throws on Length and is passed to ErrHnd.
			If message.Length > 0 Then
        If m_LogFullFilename.Length = 0 Then
          m_LogFullFilename = GetLogFullFilename()
        End If
				' The file is only appended to and never created here, so a call made before
				' InitLogFile, or with an empty path, is dropped.
				If File.Exists(m_LogFullFilename) Then
					Dim fs As New FileStream(m_LogFullFilename, FileMode.Append, FileAccess.Write)
					Using Writer As StreamWriter = New StreamWriter(fs)
						Writer.Write(message + vbCrLf)
						Writer.Close()
					End Using
					fs.Close()
					fs.Dispose()
					fs = Nothing
				End If
			End If
		Catch ex As Exception
			ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
		End Try

	End Sub

	'----------------------------------------------------------------
	Public Sub TermImportStepLog(Optional ByVal deviceDownloaded As Integer = -1, Optional ByVal deviceSkipped As Integer = 0)

		Try

			' Any negative count, including the default -1, falls back to the rows counted since
			' InitLogFile. Example: with four rows logged and no argument passed, the summary
			' reads "Device downloaded: 4".
			If deviceDownloaded < 0 Then
				deviceDownloaded = m_DeviceDownloaded
			End If

      If m_LogFullFilename.Length = 0 Then
        m_LogFullFilename = GetLogFullFilename()
      End If

      If File.Exists(m_LogFullFilename) Then
        Dim fs As New FileStream(m_LogFullFilename, FileMode.Append, FileAccess.Write)
        Using Writer As StreamWriter = New StreamWriter(fs)

          Writer.Write(vbCrLf)
          ' The skipped count is written only in Verbose mode; in Normal mode deviceSkipped is
          ' ignored.
          Select Case DownloadLogType
            Case EnuDownloadLogType.Normal
              Writer.Write("-----------------------------------------------------------------------------------------------------------------------" + vbCrLf)
              If p_ToolMode = EnuToolMode.TransferToDevice Then
                Writer.Write("Device downloaded: " + deviceDownloaded.ToString + vbCrLf)
              Else
                Writer.Write("Device uploaded: " + deviceDownloaded.ToString + vbCrLf)
              End If
              Writer.Write("-----------------------------------------------------------------------------------------------------------------------" + vbCrLf)

            Case EnuDownloadLogType.Verbose
              Writer.Write("-----------------------------------------------------------------------------------------------------------------------" + vbCrLf)
              If p_ToolMode = EnuToolMode.TransferToDevice Then
                Writer.Write("Device downloaded: " + deviceDownloaded.ToString + vbCrLf)
              Else
                Writer.Write("Device uploaded: " + deviceDownloaded.ToString + vbCrLf)
              End If
              Writer.Write("Download skipped : " + deviceSkipped.ToString + vbCrLf)
              Writer.Write("-----------------------------------------------------------------------------------------------------------------------" + vbCrLf)

          End Select

          Writer.Close()

        End Using
        fs.Close()
        fs.Dispose()
        fs = Nothing

      End If

    Catch ex As Exception
			ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
		End Try

	End Sub

  '----------------------------------------------------------------

  Public Sub TermLogFile()

    Try
      If m_LogFullFilename.Length = 0 Then
        m_LogFullFilename = GetLogFullFilename()
      End If
      If File.Exists(m_LogFullFilename) Then
        Dim fs As New FileStream(m_LogFullFilename, FileMode.Append, FileAccess.Write)
        Using Writer As StreamWriter = New StreamWriter(fs)
          Writer.Write(vbCrLf)
          Writer.Write("=======================================================================================================================" + vbCrLf)
          ' Total duration is measured from the m_ProcessStart set by InitLogFile; if InitLogFile
          ' never ran on this instance, the start is the default DateTime value.
          m_ProcessEnd = Date.Now
          Dim txt = GetDurationString(m_ProcessStart, m_ProcessEnd)
          If p_ToolMode = EnuToolMode.TransferToDevice Then
            Writer.Write(m_ProcessEnd.ToString + ": << Downloading Finished >> - TOTAL DURATION: " + txt + vbCrLf)
          Else
            Writer.Write(m_ProcessEnd.ToString + ": << Uploading Finished >> - TOTAL DURATION: " + txt + vbCrLf)
          End If
          Writer.Write("=======================================================================================================================" + vbCrLf)

          Writer.Close()

        End Using
        fs.Close()
        fs.Dispose()
        fs = Nothing

      End If
    Catch ex As Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
    End Try

  End Sub
  '----------------------------------------------------------------

	Private Function GetLogFullFilename() As String
		Dim pathFileName As String = ""


		Try

      ' Returns an empty string when there is no global info or no file name; callers treat an
      ' empty path as nothing to write to.
      If m_GlobalInfo IsNot Nothing Then

				Dim fn = m_LogFilename
				If fn.Length > 0 Then

					Dim logPath = m_GlobalInfo.CurrentUsersAppPath() + "\Logs\"
					' The Logs folder is created on demand, so the first path lookup may write to
					' disk.
					If Not Directory.Exists(logPath) Then
						Directory.CreateDirectory(logPath)
					End If

          pathFileName = logPath + m_LogFilename

        End If

      End If


    Catch ex As Exception
      ' Any failure, such as the folder not being creatable, returns the non-empty marker string;
      ' callers that only test Length will not rebuild it.
      pathFileName = ERRSTRING_GENERIC
    End Try

    Return pathFileName

  End Function

  '----------------------------------------------------------------

End Class
