''' <summary>
''' Runs a connect or download operation and reports completion through the ThreadDone event: "OK"
''' on success, or "ERROR" after passing the exception message, class and method name to ErrHnd.
''' Download first sets the operation type on the shared pobjControllerInfo, Direct or Indirect,
''' from pDownloadTransferMethod, so both must be set beforehand. ThreadDone is raised on whichever
''' thread runs the method.
''' </summary>
Public Class clsThreadUtils

    Friend Event ThreadDone(Result As String)

    Friend Sub Connect()
        Try
            StartDirectEthernetConnection()
            RaiseEvent ThreadDone("OK")
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
            RaiseEvent ThreadDone("ERROR")
        End Try
    End Sub

    Friend Sub Download()
        Try
            pobjControllerInfo.OperationType = If(pDownloadTransferMethod = TransferMethod.Direct, SolreTra.Garvevex.DataAccess.Synchronization.Common.OperationType.DownloadOffboardDirect, SolreTra.Garvevex.DataAccess.Synchronization.Common.OperationType.DownloadOffboardIndirect)
            DownloadOperation(pobjControllerInfo)
            RaiseEvent ThreadDone("OK")
        Catch ex As Exception
            ErrHnd(System.Reflection.MethodInfo.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodInfo.GetCurrentMethod().Name, ex.Message, False)
            RaiseEvent ThreadDone("ERROR")
        End Try
    End Sub

End Class
