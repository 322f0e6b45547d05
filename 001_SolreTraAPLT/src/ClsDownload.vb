' Runs device transfers in parallel on a fixed pool of slots. InitDownload sizes two parallel
' arrays from the configured maximum: one holds the IAsyncResult of each started transfer, the
' other a busy flag for the same index. Each StartDownLoad call first refreshes the flags from the
' async results, then takes the lowest free slot and starts Download there asynchronously.
' Download sets the controller's operation type from the transfer type and tool mode, then hands
' the controller to DownloadOperation. InitDownload must run before StartDownLoad, because the
' arrays are unset until then. Exceptions are passed to ErrHnd rather than thrown.
Option Compare Text

Imports Garvevex.FCAccess.FCAccess
Imports SolreTra.Garvevex.DataAccess.Synchronization.Common

Public Class ClsDownload

  ''' <summary>
  ''' Kept at zero or above by DecreaseThreadCounter.
  ''' </summary>
  Private _downloadingThreadCounter As Int32 = 0
  ''' <summary>
  ''' Slot i holds the async result of the transfer started in slot i; Nothing means the slot has
  ''' never been used.
  ''' </summary>
  Private _downloadThreadArray() As System.IAsyncResult
  ''' <summary>
  ''' True while the transfer in the same slot of _downloadThreadArray is still running;
  ''' UpdateBoolVector refreshes it before each slot is chosen.
  ''' </summary>
  Private _isBusyThreadIndexArray() As Boolean

  ''' <summary>
  ''' Matches the signature of Download so that Download can be started with BeginInvoke.
  ''' </summary>
  Public Delegate Function DownloadDelegate(ByVal controllerInfo As ClsControllerInfo) As Boolean

  '----------------------------------------------------------------
  ' ROUTINE:  	 InitDownload
  '----------------------------------------------------------------
  Friend Sub InitDownload()
    Dim NumMaxCons As Int32

    Try
      NumMaxCons = pInitSettings.MaxNumbParallelDownload
      ' Values below 1 are raised to 1 so at least one slot exists; a setting of 0 yields
      ' one-element arrays, and only one transfer can then run at a time.
      If NumMaxCons < 1 Then NumMaxCons = 1

      '--------------------------------------------------------------------------------------------------------
      ' Dimension to NumMaxCons - 1 as N_parallel connections are indexed from 0 to N_parallel -1, i.e. 0 to 2 
      '--------------------------------------------------------------------------------------------------------
      ReDim _downloadThreadArray(NumMaxCons - 1)
      ReDim _isBusyThreadIndexArray(NumMaxCons - 1)
      ' All slots start free.
      ResetBoolVector(_isBusyThreadIndexArray)
    Catch ex As System.Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
    End Try

  End Sub

  '----------------------------------------------------------------

  Friend Function GetFirstFreeIndex(ByRef bv As Boolean()) As Int32
    Dim j As Int32
    Dim i As Int32

    ' Returns -99 when every flag is True and -999 when an exception is caught, the same values as
    ' ERR_Init and ERR_Generic in ClsError; callers test for a negative result.
    GetFirstFreeIndex = -99
    Try
      ' With one element, only that element is tested. Otherwise the scan runs upward from the
      ' lower bound and stops at the first False, so the lowest free index wins; for example,
      ' flags (True, False, False) give 1.
      If LBound(bv) = UBound(bv) Then
        If Not bv(LBound(bv)) Then GetFirstFreeIndex = LBound(bv)
      Else
        j = LBound(bv)
        i = UBound(bv)
        For h = j To i
          If Not bv(h) Then
            GetFirstFreeIndex = h
            Exit For
          End If
        Next h
      End If
    Catch ex As System.Exception
      GetFirstFreeIndex = -999
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
    End Try
  End Function

  '----------------------------------------------------------------

  Friend Sub UpdateBoolVector(ByRef ar() As System.IAsyncResult, ByRef bv() As Boolean)
    Dim j As Int32
    Dim i As Int32

    Try
      ' Only the upper bounds are compared; on a mismatch the flags are left as they were and a
      ' message is reported.
      If UBound(ar) = UBound(bv) Then
        j = LBound(bv)
        i = UBound(bv)
        For h = j To i
          ' A slot counts as busy only while its transfer has started and IsCompleted is still
          ' False; finished slots and never-used slots become free for reuse.
          If Not ar(h) Is Nothing Then
            bv(h) = Not ar(h).IsCompleted
          Else
            bv(h) = False
          End If
        Next h
      Else
        ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, "The vectors passed as parameters MUST have the same dimensions !", False)
      End If

    Catch ex As System.Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
    End Try
  End Sub

  '----------------------------------------------------------------

  Friend Sub StartDownLoad(ByVal controllerInfo As ClsControllerInfo)
    Dim Idx As Int32

    Try
      ' Flags must be refreshed first, or slots whose transfers have finished would still look
      ' busy. Example: with three slots where only slot 2 has completed, slot 2 is chosen and its
      ' old async result is overwritten.
      UpdateBoolVector(_downloadThreadArray, _isBusyThreadIndexArray)
      Idx = GetFirstFreeIndex(_isBusyThreadIndexArray)
      If Idx >= 0 Then
        Dim del As New DownloadDelegate(AddressOf Download)
        ' Starts Download on a pool thread with no callback or state object; the call returns at
        ' once, and the result is kept only so IsCompleted can be polled.
        _downloadThreadArray(Idx) = del.BeginInvoke(controllerInfo, Nothing, Nothing)
        _isBusyThreadIndexArray(Idx) = True
      Else
        ' No slot is free, so this controller is not started, queued or retried here.
        ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, "Invalid thread index", False)
      End If
    Catch ex As System.Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
    End Try
  End Sub

  '----------------------------------------------------------------

  Friend Sub DecreaseThreadCounter()
    Try
      ' The guard keeps the counter from going negative when this is called more often than
      ' needed.
      If _downloadingThreadCounter > 0 Then
        _downloadingThreadCounter -= 1
      End If
    Catch ex As System.Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
    End Try
  End Sub

  '----------------------------------------------------------------

  Private Sub ResetBoolVector(ByRef bv() As Boolean)
    Dim j As Int32
    Dim i As Int32

    Try
      j = LBound(bv)
      i = UBound(bv)
      For h = j To i
        bv(h) = False
      Next h

    Catch ex As System.Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
    End Try
  End Sub

  '----------------------------------------------------------------

  Private Function Download(ByVal ControllerInfo As ClsControllerInfo) As Boolean

    Download = False
    Dim MiscFileTranfer As DataSet_Info.dtOperationRow

    Try
      ' Data transfers run only when the operation row with ID 0 exists and is marked required; a
      ' missing or unrequired row leaves the controller untouched.
      If ControllerInfo.TransferType = EnuTransferType.TransferData Then
        MiscFileTranfer = ControllerInfo.LoadOperation.FindByID(0)
        If Not MiscFileTranfer Is Nothing Then
          If MiscFileTranfer.IsRequired Then
            ControllerInfo.OperationType = SolreTra.Garvevex.DataAccess.Synchronization.Common.OperationType.TRFFHND
            DownloadOperation(ControllerInfo)
          End If
        End If
      Else
        ' For other transfer types, the global tool mode rather than the transfer type decides
        ' which of the two operations is used.
        If p_ToolMode = EnuToolMode.TransferToDevice Then
          ControllerInfo.OperationType = (SolreTra.Garvevex.DataAccess.Synchronization.Common.OperationType.TRFFDWN)
        Else
          ControllerInfo.OperationType = (SolreTra.Garvevex.DataAccess.Synchronization.Common.OperationType.TRFFGPL2UPL)
        End If
        DownloadOperation(ControllerInfo)
      End If

    Catch ex As System.Exception
      Download = False
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
    End Try
  End Function

  '----------------------------------------------------------------

End Class
