' Serilog file-sink hook that empties the log file the first time this instance opens it. It keeps
' the stream so Truncate can empty it again later.
Imports System.IO
Imports System.Text
Imports Serilog.Sinks.File

Public Class LogTruncater
    Inherits FileLifecycleHooks

    Private Latch As Boolean = True
    Private OpenedStream As Stream

    Public Overrides Function OnFileOpened(path As String, underlyingStream As Stream, encoding As Encoding) As Stream
        OpenedStream = underlyingStream
        ' Latch limits automatic truncation to the first open; later opens keep their existing
        ' content.
        If Latch Then
            Truncate()
            Latch = False
        End If

        Return MyBase.OnFileOpened(path, underlyingStream, encoding)
    End Function

    Public Sub Truncate()
        If OpenedStream IsNot Nothing AndAlso OpenedStream.CanWrite Then
            OpenedStream.SetLength(0)
            OpenedStream.Flush()
        End If
    End Sub
End Class
