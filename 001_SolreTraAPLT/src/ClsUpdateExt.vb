' Wraps one FileProgressUpdate with a Processed flag, starting unprocessed with no update.
Imports SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers

Public Class ClsUpdateExt

    Sub New()
        Me.Processed = False
        Me.Value = Nothing
    End Sub

    Public Property Processed As Boolean
    Public Property Value As FileProgressUpdate
End Class
