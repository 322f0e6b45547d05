Imports Serilog

Imports System.IO
Imports System.Net.Http
Imports System.Threading
Imports SolreTra.Tools.Garvevex.DeviceLoading
Imports SolreTra.Tools.Packaging
Imports SolreTra.Tools.Garvevex.Modeling.Control
Imports SolreTra.Tools.Garvevex.Applications.Controllers
Imports SolreTra.Tools.Garvevex.DeviceMessaging.Mce
Imports SolreTra.Tools.Garvevex.DeviceMessaging.Soap.Http
Imports SolreTra.Tools.Garvevex.DeviceMessaging.Soap
Imports SolreTra.Tools.Garvevex.DeviceMessaging
Imports SolreTra.Tools.Garvevex.DataTypes
Imports SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers
Imports SolreTra.Tools.Useful

Imports Microsoft.Extensions.Logging
Imports Microsoft.Extensions.Logging.Abstractions

''' <summary>
''' Shared state for the multicast process: one connection (adapter and bus), the loaded packages,
''' the CAFs keyed by instance number, the planners and the transfer updates. Every connect replaces
''' the adapter and bus after ResetConnection_Async.
''' </summary>
Module ModMulticast

#Region " Variable and constant defintions "

  ' Create a logger for use in this class
  Friend logFactory As ILoggerFactory = Nothing

  ' Use only one SOAP adapter for the application
  Friend p_SoapAdapter As GarvevexSoapAdapter = Nothing

  Friend p_CommandEngineAdapter As GarvevexCommandEngineAdapter

  Friend p_Bus As SolreTra.Tools.Switchboard.Bus

  Friend Canceller As New CancellationTokenSource
  ''' <summary>
  ''' Canceller is created once. A CancellationTokenSource cannot be reset, so after Cancel every
  ''' later call that passes CancelToken sees it as cancelled unless Canceller is replaced.
  ''' </summary>
  Public ReadOnly Property CancelToken As Threading.CancellationToken
    Get
      Return Canceller.Token
    End Get
  End Property

  Friend TaskCanceller As CancellationTokenSource

  Friend p_PackageManager As PackageManager

  Friend p_ControlDataCache As ControlDataCache

  ' The following are used for slection of load abilities
  ' I = include firmware for field controllers preference
  ' T = transfer preference
  Friend p_IncludeFirmware As Integer
  ''' <summary>
  ''' 1-based; GetTransferPreference subtracts 1 before the enum cast.
  ''' </summary>
  Friend p_TransferPreference As Integer
  'CAF  
  Friend p_InstanceNumbersAndCafs As New Dictionary(Of UInteger, Caf)

  ' Update downloaded object during transfer
  Friend p_Update As FileProgressUpdate

  Friend p_ListOfUpdate As New List(Of ClsUpdateExt)

  Friend Property p_Planner As LoadPlanner

  Friend Property p_PlannerList As New List(Of LoadPlanner)

  Friend p_LoadPlannerIndex As Integer = 0

#End Region

  ''' <summary>
  ''' Initializes the multicast process by setting up logging and creating a logger factory.
  ''' </summary>
  Friend Sub InitMulticastProcess()
    ' Only the presence of VerboseErrorLog.aplt in the application folder matters; its content is
    ' not read.
    Try
      ' Check if there is a configuration file to do verbose logging
      Dim logVerbosely As Boolean = File.Exists(pGlobalInfo.AppPath & "\VerboseErrorLog.aplt")

      Dim logTruncater = New LogTruncater()

      ' Create a source for logging within the application
      Dim logFileFullPath = ModErrorLog.GetMulticastLogFilename()
      Dim loggerConfiguration = New Serilog.LoggerConfiguration()
      ' Each log file is limited to 1024 * 1024 * 1024 = 1,073,741,824 bytes (1 GiB), and reaching
      ' that size starts a new file.
      With loggerConfiguration
        ' Set output to visual studio 2019 output window
        .WriteTo.Debug(outputTemplate:="{Level:u1} {Scope}:{RequestID}: {Message}{NewLine}{Exception}")
        '
        ' Set output file
        .WriteTo.File(
            path:=logFileFullPath,
            outputTemplate:="{Timestamp:yyyy-MM-dd HH:mm:ss.fff} {Level:u1} {SourceContext}:{ThreadId} {Scope}:{RequestID}: {Message}{NewLine}{Exception}",
            fileSizeLimitBytes:=1024 * 1024 * 1024,
            rollOnFileSizeLimit:=True,
            hooks:=logTruncater
            )
        ' These enrichers fill {ThreadId}, {Scope} and {RequestID} in the output templates.
        .Enrich.WithThreadId()
        .Enrich.FromLogContext()
        ' Serilog runs at Verbose or Debug, but logFactory below passes only Error and above
        ' unless verbose, so loggers created from it stay quiet at lower levels.
        If logVerbosely Then
          ' Set minimum logging level to Verbose
          .MinimumLevel.Verbose()
        Else
          ' Set minimum logging level to Debug
          .MinimumLevel.Debug()
        End If
      End With

      ' Setup logging
      Serilog.Log.Logger = loggerConfiguration.CreateLogger()

      ' Bridge from serilog to Microsoft logger factory
      logFactory = Microsoft.Extensions.Logging.LoggerFactory.Create(Function(builder) builder.AddSerilog().SetMinimumLevel(CType(IIf(logVerbosely, LogLevel.Trace, LogLevel.Error), LogLevel)))

    Catch ex As Exception
      ' On failure logFactory stays Nothing, so ConnectViaPassthru_Async fails at
      ' logFactory.CreateLogger and ends in its own catch.
      ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
      Exit Sub
    End Try

  End Sub

  Friend Sub LoadPackages()
    Try
      ' CalculateDownloadPlan_Async plans only when both objects exist, so if either constructor
      ' throws, planning is skipped.
      p_PackageManager = New PackageManager()
      p_ControlDataCache = New ControlDataCache(p_PackageManager, logFactory)
      p_PackageManager.LoadPackagesAndCertificatesFromDefaultLocation()
    Catch ex As Exception
      ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
      Exit Sub
    End Try
  End Sub

#Region " Connection functions "
  ''' <summary>
  ''' Converts the IP address string to a System.Net.IPAddress object.
  ''' </summary>
  ''' <param name="ipAddress">The IP address to convert. This should be a string representation of the IP address. If the IP address is not valid, the method will return a default value.</param>
  ''' <returns>A System.Net.IPAddress object created from the IP address string. If the IP address is invalid, the method will return Nothing.</returns>
  Friend Function GetIPAddrFromStr(ipAddress As String) As System.Net.IPAddress

    Dim stdIP As System.Net.IPAddress = Nothing
    Try
      If (IsValidIPAddress(ipAddress)) Then
        ' Convert to System.net.IPAddress
        Dim parts As String() = Split(ipAddress, ".")
        stdIP = New System.Net.IPAddress(New [Byte]() {CByte(parts(0)), CByte(parts(1)), CByte(parts(2)), CByte(parts(3))})
      End If
    Catch ex As Exception
      stdIP = Nothing
      ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
    End Try

    Return stdIP

  End Function

  ''' <summary>
  ''' Establish Garvevex Connection asynchronously
  ''' </summary>
  Friend Async Function ConnectViaPassthru_Async() As Task
    Try
      pobjConnectionStatus.ConnectionStatusCode = ConnectionStatus.InProgress
      pobjConnectionStatus.ConnectionStatusDescription = "Connection in progress"
      p_ConnectionStatus = pobjConnectionStatus.ConnectionStatusCode
      pstrStatusLabel = pobjConnectionStatus.ConnectionStatusDescription

      p_IsConnectedViaSABus = False
      p_DeviceConnectedViaSABus = Nothing ' discard previous Field Bus Device

      ' disable revocation check.
      Dim _HttpClientHandler As New System.Net.Http.HttpClientHandler
      _HttpClientHandler.CheckCertificateRevocationList = False

      ' Create a Command Engine Soap Adapter to execute Soap commands on a Command Engine servers
      Await ResetConnection_Async().ConfigureAwait(False)
      If Not p_IsHTTP Then
        p_SoapAdapter = New GarvevexSoapAdapter(logFactory.CreateLogger(Of GarvevexSoapAdapter), New Global.Garvevex.Components.Soap.SoapClient(New HttpClient(_HttpClientHandler), logFactory.CreateLogger(Of Global.Garvevex.Components.Soap.SoapClient)))
        ' NetworkCredential.Password gives p_Password as the plain string that Login takes.
        Dim autoLogoutSoapContext As AutoLogoutSoapContext = Await p_SoapAdapter.Login(GarvevexSoapAdapter.CreateHttpsWebServicePrefix(p_Host), p_UserName, New System.Net.NetworkCredential("", p_Password).Password, CancelToken)
        p_SoapAdapter.UseDefaultContext(autoLogoutSoapContext)
        p_Bus = New SolreTra.Tools.Switchboard.Bus(p_SoapAdapter, ModMulticast.logFactory)
        '
      Else
        '
        p_SoapAdapter = New LegacyGarvevexSoapAdapter(logFactory.CreateLogger(Of GarvevexSoapAdapter), New Global.Garvevex.Components.Soap.SoapClient(New HttpClient(_HttpClientHandler), logFactory.CreateLogger(Of Global.Garvevex.Components.Soap.SoapClient)))
        Dim autoLogoutSoapContext As AutoLogoutSoapContext = Await p_SoapAdapter.Login(LegacyGarvevexSoapAdapter.CreateHttpWebServicePrefix(p_Host), p_UserName, New System.Net.NetworkCredential("", p_Password).Password, CancelToken)
        p_SoapAdapter.UseDefaultContext(autoLogoutSoapContext)
        p_Bus = New SolreTra.Tools.Switchboard.Bus(p_SoapAdapter, logFactory)
        '
      End If

      ' Check connection
      If (p_Bus IsNot Nothing) Then
        p_Bus.RegisterDownloadManagerTransfers()
        pobjConnectionStatus.ConnectionStatusCode = ConnectionStatus.Connected
        pobjConnectionStatus.ConnectionStatusDescription = "Connected"
        p_ConnectionStatus = pobjConnectionStatus.ConnectionStatusCode
        pstrStatusLabel = pobjConnectionStatus.ConnectionStatusDescription
      Else
        pobjConnectionStatus.ConnectionStatusCode = ConnectionStatus.Disconnected
        pobjConnectionStatus.ConnectionStatusDescription = "Connection Error"
        p_ConnectionStatus = pobjConnectionStatus.ConnectionStatusCode
        pstrStatusLabel = pobjConnectionStatus.ConnectionStatusDescription
      End If

    Catch ex As Exception
      ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
      Exit Function
    End Try
  End Function

  ''' <summary>
  ''' The command engine's native DLL exists only on Windows: elsewhere the MCE stand-in answers
  ''' from the devices of the data layer's devices.xml.
  ''' </summary>
  Private Function StandInMce() As IMceNativeMethods
    Dim table = ControllerStandIn.DeviceTable.Load(XElement.Load(Path.Combine(Path.GetDirectoryName(CONFIGURATION_FILE), "DataAccess", "devices.xml")))
    Return New MceStandIn.ManagedMceNativeMethods(table, table.Children("").Select(Function(o) o.Reference).FirstOrDefault())
  End Function

  Friend Async Function ConnectViaBACnetRouter_Async() As Task
    Try
      pobjConnectionStatus.ConnectionStatusCode = ConnectionStatus.InProgress
      pobjConnectionStatus.ConnectionStatusDescription = "Connection in progress"
      p_ConnectionStatus = pobjConnectionStatus.ConnectionStatusCode
      pstrStatusLabel = pobjConnectionStatus.ConnectionStatusDescription

      ' Clearing the reference makes the next discovery run without a supervisor, on trunk 1.
      p_SupervDeviceReference = ""

      ' Do not create a new pSchedule connection details are not available
      If p_ConnectionParam Is Nothing Then
        Exit Function
      End If

      ' Create a Command Engine Soap Adapter to execute Soap commands on a Command Engine server
      Await ResetConnection_Async().ConfigureAwait(False)
      ' Create a Command Engine Soap Adapter to execute Soap commands on a Command Engine server
      If Environment.OSVersion.Platform <> PlatformID.Win32NT Then
        p_CommandEngineAdapter = New GarvevexCommandEngineAdapter(StandInMce(), logFactory, System.Net.IPAddress.Parse(p_ConnectionParam.InterfaceAddress), UInt16.Parse(p_ConnectionParam.UDPPort.ToString()), System.Net.IPAddress.Parse(p_ConnectionParam.IPAddress), UInt16.Parse(p_ConnectionParam.NetworkNumber.ToString()))
      Else
      p_CommandEngineAdapter = GarvevexCommandEngineAdapter.RoutedBACnetIP(
        logFactory,
        System.Net.IPAddress.Parse(p_ConnectionParam.InterfaceAddress),
        UInt16.Parse(p_ConnectionParam.UDPPort.ToString()),
        System.Net.IPAddress.Parse(p_ConnectionParam.IPAddress),
        UInt16.Parse(p_ConnectionParam.NetworkNumber.ToString())
      )
      End If
      Await p_CommandEngineAdapter.Validate(ModMulticast.CancelToken)
      p_Bus = New SolreTra.Tools.Switchboard.Bus(p_CommandEngineAdapter, logFactory)

      ' Check connection
      If (p_Bus IsNot Nothing) Then
        p_Bus.RegisterDownloadManagerTransfers()
        Dim busType As Integer? = p_CommandEngineAdapter.BusType
        ' Only BusType 1 counts as an SA Bus connection, and only then is the adapter's
        ' FieldController kept.
        p_IsConnectedViaSABus = CBool(busType = 1)
        If p_IsConnectedViaSABus Then
          p_DeviceConnectedViaSABus = p_CommandEngineAdapter.FieldController
        End If
        pobjConnectionStatus.ConnectionStatusCode = ConnectionStatus.Connected
        pobjConnectionStatus.ConnectionStatusDescription = "Connected" & If(p_IsConnectedViaSABus, " (via SA Bus)", "").ToString
        p_ConnectionStatus = pobjConnectionStatus.ConnectionStatusCode
        pstrStatusLabel = pobjConnectionStatus.ConnectionStatusDescription
      Else
        p_IsConnectedViaSABus = False
        p_DeviceConnectedViaSABus = Nothing ' discard previous Field Bus Device
        pobjConnectionStatus.ConnectionStatusCode = ConnectionStatus.Disconnected
        pobjConnectionStatus.ConnectionStatusDescription = "Connection Error"
        p_ConnectionStatus = pobjConnectionStatus.ConnectionStatusCode
        pstrStatusLabel = pobjConnectionStatus.ConnectionStatusDescription
      End If
    Catch ex As Exception
      ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
      Exit Function
    End Try
  End Function

  Friend Async Function ConnectViaDirectBACnetIP_Async() As Task
    Try
      pobjConnectionStatus.ConnectionStatusCode = ConnectionStatus.InProgress
      pobjConnectionStatus.ConnectionStatusDescription = "Connection in progress"
      p_ConnectionStatus = pobjConnectionStatus.ConnectionStatusCode
      pstrStatusLabel = pobjConnectionStatus.ConnectionStatusDescription

      p_IsConnectedViaSABus = False
      p_DeviceConnectedViaSABus = Nothing ' discard previous Field Bus Device
      p_SupervDeviceReference = ""

      ' Do not create a new pSchedule connection details are not available
      If p_ConnectionParam Is Nothing Then
        Exit Function
      End If

      ' Create a Command Engine Soap Adapter to execute Soap commands on a Command Engine server
      Await ResetConnection_Async().ConfigureAwait(False)
      ' Create a Command Engine Soap Adapter to execute Soap commands on a Command Engine server
      If Environment.OSVersion.Platform <> PlatformID.Win32NT Then
        p_CommandEngineAdapter = New GarvevexCommandEngineAdapter(StandInMce(), logFactory, System.Net.IPAddress.Parse(p_ConnectionParam.InterfaceAddress), UInt16.Parse(p_ConnectionParam.UDPPort.ToString()), Nothing, 0)
      Else
      p_CommandEngineAdapter = GarvevexCommandEngineAdapter.DirectBACnetIP(
        logFactory,
        System.Net.IPAddress.Parse(p_ConnectionParam.InterfaceAddress),
        UInt16.Parse(p_ConnectionParam.UDPPort.ToString())
      )
      End If
      Await p_CommandEngineAdapter.Connect(ModMulticast.CancelToken)
      p_Bus = New SolreTra.Tools.Switchboard.Bus(p_CommandEngineAdapter, logFactory)

      ' Check connection
      If (p_Bus IsNot Nothing) Then
        p_Bus.RegisterDownloadManagerTransfers()
        pobjConnectionStatus.ConnectionStatusCode = ConnectionStatus.Connected
        pobjConnectionStatus.ConnectionStatusDescription = "Connected"
        p_ConnectionStatus = pobjConnectionStatus.ConnectionStatusCode
        pstrStatusLabel = pobjConnectionStatus.ConnectionStatusDescription
      Else
        pobjConnectionStatus.ConnectionStatusCode = ConnectionStatus.Disconnected
        pobjConnectionStatus.ConnectionStatusDescription = "Connection Error"
        p_ConnectionStatus = pobjConnectionStatus.ConnectionStatusCode
        pstrStatusLabel = pobjConnectionStatus.ConnectionStatusDescription
      End If
    Catch ex As Exception
      ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
      Exit Function
    End Try
  End Function

  ''' <summary>
  ''' Discovers a list of controllers on a trunk and adds them to a dictionary of discovered devices.
  ''' </summary>
  Friend Async Function DiscoverControllerList_Async() As Task
    Try
      pdiscoveryStatus = SolreTra.Garvevex.DataAccess.Synchronization.Common.DiscoveryStatus.InProgress
      pdiscoveryStatusDescr = "Discovery in progress"
      pstrStatusLabel = pdiscoveryStatusDescr

      Dim abort As Boolean = False
      ' Create a cancellation token that gets cancelled
      ' when Canceller.Token gets cancelled
      TaskCanceller?.Dispose()
      TaskCanceller = CancellationTokenSource.CreateLinkedTokenSource(CancelToken)

      Dim trunknumbervalue As UInteger
      trunknumbervalue = UInt32.Parse(p_TrunkNumber.ToString())

      Dim sideString As String = ""
      Dim deviceString As String = ""

      ' Get string representations from SupervDeviceReference
      If (p_SupervDeviceReference.Length > 0 AndAlso InStr(p_SupervDeviceReference, ":", CompareMethod.Text) > 0) Then
        ' The reference has the form "side:device"; for example, "A:B" gives side "A" and device
        ' "B". Text after a second colon is ignored.
        Dim reference() As String
        reference = Split(p_SupervDeviceReference, ":")
        sideString = reference(0)
        deviceString = reference(1) ' master or subordinate
      End If

      ' From Guide to Equipment Communication: Device Discovery
      ' In the Room, SA Bus System, on a WS - UD Touchscreen TEC
      ' we have to perform a discovery and the results in one entry for the TEC.
      ' If you are going to perform another discovery from another device,
      ' you should wait until the first discovery to finish.

      ' Use SupervDevice to discovery devices connected to "Supervisory" controller
      ' SupervDevice is None for the multiple Gateway situation when each Gateway is discovered
      ' with separate discovery that results in separate tree roots in the applications
      Dim listDiscoveredDevices As SolreTra.Tools.Garvevex.DeviceMessaging.Requests.DeviceDiscovery
      Dim supervisor As GarvevexDevice = If(sideString.Length > 0 OrElse deviceString.Length > 0, New GarvevexDevice(sideString, deviceString), Nothing)
      ' Without a supervisor, p_TrunkNumber is ignored and discovery runs on trunk 1.
      If (supervisor Is Nothing) Then trunknumbervalue = 1
      listDiscoveredDevices = New SolreTra.Tools.Garvevex.DeviceMessaging.Requests.DeviceDiscovery(supervisor, trunknumbervalue)

      Dim repeatCount As Integer = 1
      Dim deviceDiscoveryResults As IEnumerable(Of DeviceDiscoveryResult) = Nothing
      ' Up to five attempts are made. The loop stops at the first result that is not Nothing, even
      ' an empty one. Every exception counts as one attempt and is logged with its attempt number.
      While (deviceDiscoveryResults Is Nothing AndAlso repeatCount <= 5)
        Try
          deviceDiscoveryResults = Await p_Bus.Submit(listDiscoveredDevices, TaskCanceller.Token)
        Catch ex As Exception
          ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, "Submit Request Exception: " & ex.Message, False)
          ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, "Submit Request repetition #" & repeatCount.ToString(), False)
        End Try
        repeatCount += 1
      End While

      ' This function never sets a finished discovery status, so pdiscoveryStatus stays InProgress
      ' on every path and the caller must set the final state. Results are appended to
      ' pallDiscoveredDevices, which is not cleared here.
      If (deviceDiscoveryResults IsNot Nothing AndAlso deviceDiscoveryResults.Count > 0) Then

        For Each discoveredController In deviceDiscoveryResults

          ' Each controller has its own Try. One bad result, for example an empty
          ' FieldControllerModel or JalberioSystemStatus whose .Value throws, is logged and the rest
          ' are still added.
          Try

            If (discoveredController IsNot Nothing) Then

              ' Retrieve the Controller Number for the discovered controller if its not a TEC
              Dim fieldDevice As RemoteFieldDevice = Nothing

              ' A result with an IP address becomes a BACnet device; one without becomes an MS/TP
              ' device. A result that converts to Nothing is skipped without a log entry.
              If (discoveredController.IpAddress IsNot Nothing) Then
                fieldDevice = discoveredController.AsBACnetDevice()
              Else
                fieldDevice = discoveredController.AsMstpDevice()
              End If

              ' If the device is not a TEC, then add it to the dictionary
              If (fieldDevice IsNot Nothing) Then
                Dim newentry As New DiscoveredDeviceInfo()
                ' Change the status if the controller does not have controller number (TEC)

                With newentry
                  .DeviceObject = fieldDevice
                  .DeviceName = discoveredController.DeviceObjectName
                  .SystemName = discoveredController.ControlSystemObjectName
                  .MacAddress = discoveredController.MstpMacAddress
                  .ModelEnum = discoveredController.FieldControllerModel.Value
                  .ModelName = ClsEnum.GetDeviceModelName(discoveredController.FieldControllerModel.Value)
                  .StatusEnum = discoveredController.JalberioSystemStatus.Value
                  .StatusDescription = ClsEnum.GetJALBERIOSystemStatusDescription(.StatusEnum)
                  .DisplayName = discoveredController.DisplayName
                  .DeviceBACoid = discoveredController.BACoid.ToString()
                  .Instancenumber = discoveredController.BACnetInstanceNumber
                  .ControllerNumber = GetUInt(discoveredController.ControllerNumber, 0UI, 0UI)
                  .DHCPenabled = GetBln(discoveredController.DhcpEnabled, False, False)
                  .ComputerName = discoveredController.ComputerName
                  .IPAddress = GetStr(discoveredController.IpAddress, "", "")
                End With
                pallDiscoveredDevices.Add(newentry)
              End If
            Else
              ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, "Discovered Device is not valid (is 'Nothing')", False)
            End If

          Catch ex As Exception
            ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
          End Try

        Next

      End If

    Catch ex As Exception
      ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
      Exit Function
    End Try
  End Function

  Public Sub ProgressUpdateRow(update As FileProgressUpdate)
    Try
      Dim dataRow As Utils_DS.DeviceListRow = Nothing
      If (update IsNot Nothing AndAlso update.Device IsNot Nothing) Then
        ' Retrieve the Controller Number for the discovered controller if its not a TEC
#Disable Warning IDE0059 ' Unnecessary assignment of a value
        Dim dataRetrieved As DataRow = Nothing ' not Invalid
#Enable Warning IDE0059 ' Unnecessary assignment of a value
        ' Identify if with controller number or IP address
        ' If there is IP address
        If (InStr(update.Device.DeviceFragment, "i.") > 0) Then ' Not existing control number _
          Dim ipController As BACnetDevice = DirectCast(update.Device, BACnetDevice)
          If (ipController IsNot Nothing) Then
            ' Rows.Find only find values in the primary table.
            ' So defined we will search by "Find" clause instead
            Dim getInstanceNo As UInteger = ipController.InstanceNumber

            ' Orig_InstNumber is tried first and InstanceNumber only when no row matches. A row
            ' whose instance number is being changed is therefore still found by the number the
            ' device reported. Only selected rows count, and the first match wins.
            Dim listOfRows() As DataRow = p_DeviceList.Select("Orig_InstNumber = " & getInstanceNo.ToString & " AND Selected = True")

            If listOfRows IsNot Nothing AndAlso listOfRows.Count > 0 Then
              For Each row In listOfRows
                If row IsNot Nothing Then
                  dataRetrieved = row
                  Exit For
                End If
              Next
            Else
              listOfRows = p_DeviceList.Select("InstanceNumber = " & getInstanceNo.ToString & " AND Selected = True")
              If listOfRows IsNot Nothing AndAlso listOfRows.Count > 0 Then
                For Each row In listOfRows
                  If row IsNot Nothing Then
                    dataRetrieved = row
                    Exit For
                  End If
                Next
              End If
            End If
          End If
        Else ' With Controller number
          Dim mstpController As MstpDevice = DirectCast(update.Device, MstpDevice)
          If (mstpController IsNot Nothing) Then
            ' Instead of using Find, we will use Select() of the table
            Dim getMac As UInteger = mstpController.MacAddress

            Dim listOfRows() As DataRow = p_DeviceList.Select("MACAddress = " & getMac.ToString & " AND Selected = True")
            For Each row In listOfRows
              If row IsNot Nothing Then
                dataRetrieved = row
                Exit For
              End If
            Next
          End If
        End If

        If (dataRetrieved IsNot Nothing) Then
          dataRow = DirectCast(dataRetrieved, Utils_DS.DeviceListRow)
          With dataRow

            ' ProcessStatus only ever rises here. 4 is set on the first Sending update together
            ' with the start time, and 5 on completion together with the end time, so repeated or
            ' late updates cannot move a row back.
            Select Case update.Status
              ' If file transfer is complete
              Case FileProgressUpdate.FileProgressStatus.Complete
                If update.DeviceCompletedSuccessfully Then
                  If .ProcessStatus < 5 Then
                    .DownloadStatus = "Download completed" & IIf(.ActivateAfterTransfer, ", Activation pending", "").ToString()
                    .ProcessStatus = 5
                    .DownloadEndTime = Date.Now
                    pobjDownloadLog.TermDeviceDownloadLog(dataRow)
                  End If
                ElseIf update.DeviceCompleted Then
                  If update.DownloadManagerError.HasValue AndAlso update.DownloadManagerError.ToString().Length > 0 Then
                    .DownloadStatus = Left("Download completed with error (" & update.DownloadManagerError.ToString() & ")", 255)
                  ElseIf .ProcessStatus < 5 Then
                    .DownloadStatus = "Download completed" & IIf(.ActivateAfterTransfer, ", Activation pending", "").ToString()
                    .ProcessStatus = 5
                    .DownloadEndTime = Date.Now
                    pobjDownloadLog.TermDeviceDownloadLog(dataRow)
                  End If
                End If
              ' If file is not complete
              Case FileProgressUpdate.FileProgressStatus.Sending
                .DownloadStatus = Left("Transfer to device in progress: " & update.ProgressPercentage.ToString() & "%", 255)

                ' update time download status of each device
                If .ProcessStatus < ProcessStatus.Downloading Then
                  .ProcessStatus = ProcessStatus.Downloading
                  .DownloadStartTime = Date.Now
                End If
              Case FileProgressUpdate.FileProgressStatus.Verifying
                .DownloadStatus = Left("Verification", 255)
              Case FileProgressUpdate.FileProgressStatus.NoFileAvailable '(INCOMPLETE)
                .DownloadStatus = Left("Skipped", 255)
              Case FileProgressUpdate.FileProgressStatus.Error
                .DownloadStatus = Left("Error occurred", 255)
                If (update.DownloadManagerError IsNot Nothing) Then
                  .DownloadStatus = Left("Download completed with error (" & update.DownloadManagerError.ToString() & ")", 255)
                End If
              Case FileProgressUpdate.FileProgressStatus.None
                .DownloadStatus = Left("<none>", 255)
            End Select

            ' This block runs for every update, whatever its Status, so when the device-completed
            ' flags are set the completion text replaces whatever the Select Case above wrote. The
            ' ProcessStatus < 5 guard makes sure the end time and TermDeviceDownloadLog happen
            ' once per row, even though later updates repeat the flags.
            If update.DeviceCompletedSuccessfully Then
              If .ProcessStatus < 5 Then
                .DownloadStatus = "Download completed" & IIf(.ActivateAfterTransfer, ", Activation pending", "").ToString()
                .ProcessStatus = 5
                .DownloadEndTime = Date.Now
                pobjDownloadLog.TermDeviceDownloadLog(dataRow)
              End If
            ElseIf update.DeviceCompleted Then
              If update.DownloadManagerError.HasValue AndAlso update.DownloadManagerError.ToString().Length > 0 Then
                .DownloadStatus = Left("Download completed with error (" & update.DownloadManagerError.ToString() & ")", 255)
              ElseIf .ProcessStatus < 5 Then
                .DownloadStatus = "Download completed" & IIf(.ActivateAfterTransfer, ", Activation pending", "").ToString()
                .ProcessStatus = 5
                .DownloadEndTime = Date.Now
                pobjDownloadLog.TermDeviceDownloadLog(dataRow)
              End If
            End If
          End With
        Else ' no row related with data
          ' Do nothing
        End If

      End If
    Catch ex As Exception
      ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, "SubmitPlannerSchedule_Async", "ERROR: " & ex.Message, False)
      Exit Sub
    End Try
  End Sub

  Private Function GetFilePreference(value As Integer) As FilePreference
    Dim filePref As FilePreference = FilePreference.Always
    Try
      ' Converting an Integer to an enum accepts any value, so a number outside the FilePreference
      ' members is passed on unchanged.
      filePref = CType(value, FilePreference)
    Catch ex As Exception
      filePref = FilePreference.Never
      ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
    End Try
    Return filePref
  End Function
  Friend Sub GetDownloadActions_Multicast()

    Try

      Dim cafFilename As String = pobjControllerInfo.DownloadCAFFilename

      Dim fromInfo As Caf
      Using inStream As FileStream = File.OpenRead(cafFilename)
        ' A .caf file is a zip archive, and only its first entry is parsed; any other extension is
        ' parsed as the raw stream. The Caf is built inside the Using blocks because the streams
        ' close when they end. An archive with no entries throws at Entries(0), and nothing is
        ' added.
        If (cafFilename.EndsWith(".caf", StringComparison.InvariantCultureIgnoreCase)) Then
          Using archive As New System.IO.Compression.ZipArchive(inStream, System.IO.Compression.ZipArchiveMode.Read)
            Dim entry = archive.Entries(0)
            Using entryStream = entry.Open()
              fromInfo = New Caf(entryStream, p_PackageManager)
            End Using
          End Using
        Else
          fromInfo = New Caf(inStream, p_PackageManager)
        End If

      End Using

      ' The key is the current row's instance number. Dictionary.Add throws on a key that is
      ' already present; the catch logs it and the Caf stored first is kept. A negative
      ' InstanceNumber fails the UInteger conversion in the same way.
      p_InstanceNumbersAndCafs.Add(CType(p_drDeviceList.InstanceNumber, UInteger), fromInfo)

    Catch ex As Exception
      ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
      Exit Sub
    End Try

  End Sub

  ''' <summary>
  ''' Returns the excuse as upper-case words for display, or "UNEXPECTED ERROR" if formatting fails.
  ''' </summary>
  Friend Function GetLoadActionDisplay(excuse As PlanExcuseType) As String
    Dim result As String = ""

    Try

      If (String.IsNullOrEmpty(result)) Then
        ' Improve the plan effect
        result = ReplaceExcuseEnumText(excuse.ToString)
      End If
    Catch ex As Exception
      result = "UNEXPECTED ERROR"
      ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
    End Try

    Return result

  End Function

  ''' <summary>
  ''' Names are spaced out before ToUpper because Replace matches case-sensitively here. Where the
  ''' text lists several names separated by commas, each comma becomes " or" after upper-casing; for
  ''' example, "NotRequested, DeviceNotReady" gives "NOT REQUESTED or DEVICE NOT READY". Names not
  ''' listed are only upper-cased, and empty input returns "".
  ''' </summary>
  Private Function ReplaceExcuseEnumText(excuseString As String) As String
    Dim result As String = ""

    Try
      If (Not String.IsNullOrEmpty(excuseString)) Then
        result = Replace(excuseString, "NotRequested", "Not Requested")
        result = Replace(result, "DeviceReadError", "Device Read Error")
        result = Replace(result, "NoPackageForCurrentDeviceVersion", "No Package For Current Device Version")
        result = Replace(result, "NoPackageForTargetDeviceVersion", "No Package For Target Device Version")
        result = Replace(result, "NoPackageForFile", "No Package For File")
        result = Replace(result, "UnsupportedForTarget", "Unsupported For Target")
        result = Replace(result, "NotApplicable", "Not Applicable")
        result = Replace(result, "NotNecessary", "Not Necessary")
        result = Replace(result, "LicenseRequirementMiss", "License Requirement Miss")
        result = Replace(result, "IncompatibleFileType", "Incompatible File Type")
        result = Replace(result, "IncompatibleFileSize", "Incompatible File Size")
        result = Replace(result, "InvalidPackageData", "Invalid Package Data")
        result = Replace(result, "RequiredFileFailed", "Required File Failed")
        result = Replace(result, "RequestConflict", "Request Conflict")
        result = Replace(result, "ModelNameMismatch", "Model Name Mismatch")
        result = Replace(result, "UnsupportedOption", "Unsupported Option")
        result = Replace(result, "MissingOtherPackage", "Missing Other Package")
        result = Replace(result, "DeviceNotReady", "Device Not Ready")
        ' Format the text
        result = result.ToUpper
        result = Replace(result, ",", " or")
      End If
    Catch ex As Exception
      result = "UNEXPECTED ERROR"
      ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
    End Try

    Return result

  End Function

  Private Function GetTransferPreference(value As Integer) As TransferPreference
    Dim transferPreference As TransferPreference = CType(-1, TransferPreference)
    Try
      ' p_TransferPreference is 1-based: 1 maps to enum value 0, 2 maps to 1, and 0 maps to -1.
      transferPreference = CType(value - 1, TransferPreference)
    Catch ex As Exception
      transferPreference = CType(-1, TransferPreference)
      ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
    End Try
    Return transferPreference
  End Function

  Private Function GetArrayFromIPString(ipString As String) As SolreTra.Tools.Garvevex.DataTypes.Array
    Dim resultArray As SolreTra.Tools.Garvevex.DataTypes.Array = Nothing

    Try
      If (IsValidIPAddress(ipString)) Then
        ' Set array the value
        Dim parts As String() = Split(ipString, ".")
        Dim newArray As New SolreTra.Tools.Garvevex.DataTypes.Array(SolreTra.Tools.Garvevex.DataTypes.DataType.UnsignedByte)
        resultArray = newArray.Add(New UnsignedByte(CByte(parts(0)))).Add(New UnsignedByte(CByte(parts(1)))).Add(New UnsignedByte(CByte(parts(2)))).Add(New UnsignedByte(CByte(parts(3))))
      End If
    Catch ex As Exception
      resultArray = Nothing
      ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
    End Try

    Return resultArray

  End Function

  Friend Async Function CalculateDownloadPlan_Async() As Task
    Try

      If (p_PackageManager IsNot Nothing And p_ControlDataCache IsNot Nothing) Then

        ' Wireless firmware is always excluded, and both MS/TP multicast background device limits
        ' are set to 10 whatever the user chose.
        Dim loadPlannerSetting As LoadPlannerOptions = New LoadPlannerOptions() With {.IncludeFirmwareImages = GetFilePreference(p_IncludeFirmware),
                .TransferPreference = GetTransferPreference(p_TransferPreference),
                .IncludeWirelessFirmwareImages = FilePreference.Never,
                .MulticastMstpManagerBackgroundDeviceLimitOverride = 10,
                .MulticastMstpSubordinateBackgroundDeviceLimitOverride = 10
        }

        Dim newPlannerOptions As LoadPlannerOptions = loadPlannerSetting

        If (newPlannerOptions Is Nothing) Then
          ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, "Error: the new Load Planner Options is invalid!", False)
          Exit Try
        End If

        p_Planner = New LoadPlanner(newPlannerOptions, p_Bus, p_ControlDataCache, LicenseInformationService.getInstance(), logFactory)

        If (p_Planner Is Nothing) Then
          ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, "Error: the new Load Planner is invalid!", False)
          Exit Try
        End If

        ' Single quotes are doubled for the DataTable filter syntax; for example, AB'C becomes
        ' 'AB''C'.
        Dim drs() As DataRow = p_DeviceList.Select(String.Format("ModelName = '{0}'", Replace(p_CurrentDeviceModelName, "'", "''")))
        Dim cIndex As Integer = 0
        While cIndex < drs.Length
          Dim drDeviceList As Utils_DS.DeviceListRow = DirectCast(drs(cIndex), Utils_DS.DeviceListRow)
          With drDeviceList

            ' Only rows that are selected, discovered and at ProcessStatus 3 are planned.
            If (.Selected And .Discovered And .ProcessStatus = ProcessStatus.InQueue) Then

              Dim cafTempFileName As String = .CAFfilename

              If (cafTempFileName.Length > 0) Then
                Dim loadActions As Caf = Nothing
                p_InstanceNumbersAndCafs.TryGetValue(CUInt(.InstanceNumber), loadActions)

                If (loadActions IsNot Nothing) Then

                  If (.DeviceObject IsNot Nothing) Then
                    Dim deviceObject As RemoteFieldDevice = DirectCast(.DeviceObject, RemoteFieldDevice)

                    If (deviceObject IsNot Nothing) Then
                      Dim plan As DevicePlan = p_Planner.AddDevice(deviceObject)

                      If (plan IsNot Nothing) Then
                        Try

                          If .ACSToDownload > 62 Then
                            plan.AddCaf(loadActions, .EnableLogicWhenActivated)
                          Else
                            plan.AddCaf(loadActions)
                          End If
                        Catch ex As Exception
                          ' A device whose CAF cannot be added stays in the planner but is
                          ' excluded, so the remaining devices are still planned.
                          plan.Exclude()
                          ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
                        End Try
                      Else
                        ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, "Error: the device plan of the following device is invalid!" + vbCrLf + drDeviceList.DeviceName, False)
                      End If
                    Else
                      ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, "Error: the device object of the following device cannot be cast as 'RemoteFieldDevice'!" + vbCrLf + drDeviceList.DeviceName, False)
                    End If
                  Else
                    ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, "Error: the device object of the following device is invalid!" + vbCrLf + drDeviceList.DeviceName, False)
                  End If
                Else
                  ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, "Error: the CAF object of the following device is invalid!" + vbCrLf + drDeviceList.DeviceName, False)
                End If
              Else
                ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, "Error: the caf filename of the following device is invalid!" + vbCrLf + drDeviceList.DeviceName, False)
              End If
            End If
          End With
          cIndex += 1
        End While

        ' Calculate the plan only if any CAF is available
        If (p_InstanceNumbersAndCafs.Count > 0) Then
          ' CancellationToken.None means that cancelling Canceller does not stop the plan
          ' calculation.
          Await p_Planner.CalculatePlan(CancellationToken.None)
        End If

        ' The planner is appended even when CalculatePlan was skipped. p_Planner is replaced on
        ' each call, so SubmitPlannerSchedule_Async works on the planner from the most recent
        ' calculation.
        p_PlannerList.Add(p_Planner)

      End If

    Catch ex As Exception
      ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, "Error: " & ex.Message, False)
      Exit Function
    End Try
  End Function

#Region " Control number "
  Friend Async Function GetControllerInfo_Async() As Task
    Try

      ' Check the device information
      If (pobjControllerInfo IsNot Nothing AndAlso pobjControllerInfo.DeviceObject IsNot Nothing) Then

        ' Create the Get Controller Information request to get the ACS version and the DMCS version of the field controller
        Dim fieldDevice As RemoteFieldDevice = DirectCast(pobjControllerInfo.DeviceObject, RemoteFieldDevice)
        Dim request As New SolreTra.Tools.Garvevex.DeviceMessaging.Requests.GetControllerInformation(fieldDevice)

        If (fieldDevice IsNot Nothing And request IsNot Nothing) Then

          ' If the IP Device is available add additional reads to it
          If (InStr(fieldDevice.DeviceFragment, "i.") > 0) Then
            ' The IP-device read adds 1136 and 1137, which are read back below as the original
            ' subnet mask and router; MS/TP devices read only 50354.
            request.AdditionalRead = New SolreTra.Tools.Garvevex.DeviceMessaging.Requests.ReadPropertyMultiple(fieldDevice.DeviceObject, {50354UI, 1136UI, 1137UI}) ' I.E 7.1+
          Else
            request.AdditionalRead = New SolreTra.Tools.Garvevex.DeviceMessaging.Requests.ReadPropertyMultiple(fieldDevice.DeviceObject, {50354UI}) ' I.E 7.1+
          End If

          If (p_Bus IsNot Nothing) Then

            ' Send Get Device Info Request to read the ACS version and the DMCS version
            Dim getdeviceinforesp As ControllerInformation = Await p_Bus.Submit(request, CancelToken)

            If (getdeviceinforesp IsNot Nothing) Then

              ' If the System Status is valid
              If (IsNumeric(getdeviceinforesp.SystemStatus)) Then
                ' Since the ControllerInformation class does not handle correctly the ConditionDetailState (ProtocolPointConfig),
                ' chnage the system status to avoid Conversion error is cInt() is larger the vbInteger.
                pobjControllerInfo.JALBERIOSystemStatus = GetUSht(CType(getdeviceinforesp.SystemStatus, Long?), 0US, 0US)
                pobjControllerInfo.JALBERIOSystemStatusDescription = ClsEnum.GetJALBERIOSystemStatusDescription(GetInt(CType(getdeviceinforesp.SystemStatus, Long?), 0, 0))
              End If

              pobjControllerInfo.ASCversion = getdeviceinforesp.AcsVersion
              pobjControllerInfo.DMCSversion = getdeviceinforesp.DmcsVersion
              ' The device reference is replaced by the one from the response.
              pobjControllerInfo.DeviceObject = getdeviceinforesp.Device

              Dim objectData As ObjectDataContainer = getdeviceinforesp.AdditionalReadResult

              If objectData IsNot Nothing Then

                ' Read I/O module variables
                If (InStr(getdeviceinforesp.Device.DeviceFragment, "i.") > 0) Then
                  ' The Orig_ values are always refreshed from the device, while IPMask and
                  ' IPRouter are filled only when still empty, so values already entered are kept.
                  Dim Orig_IPMask As String = objectData.Item(objectData.References(0)).Item(1136).ToString()
                  pobjControllerInfo.Orig_IPMask = CleanIPstring(Orig_IPMask)
                  If pobjControllerInfo.IPMask.Length = 0 Then
                    pobjControllerInfo.IPMask = pobjControllerInfo.Orig_IPMask
                  End If
                End If
                If (InStr(getdeviceinforesp.Device.DeviceFragment, "i.") > 0) Then
                  Dim Orig_IPRouter As String = objectData.Item(objectData.References(0)).Item(1137).ToString()
                  pobjControllerInfo.Orig_IPRouter = CleanIPstring(Orig_IPRouter)
                  If pobjControllerInfo.IPRouter.Length = 0 Then
                    pobjControllerInfo.IPRouter = pobjControllerInfo.Orig_IPRouter
                  End If
                End If
                If (InStr(getdeviceinforesp.Device.DeviceFragment, "i.") <= 0) Then ' Not IP-Device
                  If pobjControllerInfo.MacAddress = 0 Then
                    Dim tempMac As UInteger? = Await ReadOnlineControllerNumber(fieldDevice.DeviceObject)
                    pobjControllerInfo.MacAddress = If(tempMac.HasValue, tempMac.Value, CUInt(0))
                  End If
                End If
                objectData = Nothing

              End If

              pobjControllerInfo.BootCodeVersion = getdeviceinforesp.FixedBootVersion
              pobjControllerInfo.FirmwareVersion = getdeviceinforesp.FirmwareVersion
              ' IsValidData becomes True only after a response has been read. Any exception sets
              ' it to False and stores the message in ErrorName. If the bus or the response is
              ' Nothing, it is left unchanged.
              pobjControllerInfo.IsValidData = True

            End If
          End If
        End If
      End If
    Catch ex As Exception
      pobjControllerInfo.IsValidData = False
      pobjControllerInfo.ErrorName = "Error: " & ex.Message
      ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
    End Try
  End Function
#End Region

  ''' <summary>
  ''' Submits a planner schedule asynchronously.
  ''' </summary>
  Friend Async Function SubmitPlannerSchedule_Async() As Task
    Try
      Dim drs() As DataRow = p_DeviceList.Select(String.Format("ModelName = '{0}'", Replace(p_CurrentDeviceModelName, "'", "''")))
      Dim cIndex As Integer = 0

      While cIndex < drs.Length

        Dim drDeviceList As Utils_DS.DeviceListRow = CType(drs(cIndex), Utils_DS.DeviceListRow)
        With drDeviceList
          ' This must match the filter in CalculateDownloadPlan_Async, so that only rows that were
          ' planned get an Attempt and an ObjectReference.
          If (.Selected And .Discovered And .ProcessStatus = ProcessStatus.InQueue And .DeviceObject IsNot Nothing) Then

            .Attempt = p_DownloadAttempt
            Dim onlineDevice As RemoteFieldDevice = DirectCast(.DeviceObject, RemoteFieldDevice)

            If (onlineDevice IsNot Nothing) Then

              ' Identify if with controller number or IP address
              ' If there is IP address
              If (InStr(onlineDevice.DeviceFragment, "i.") > 0) Then
                ' Get the latest IP Address, Subnet Mask and Default Gateway from the controller
                ' Not Required anymore after new firmware allowing to set ip at current ip.
                ' In Previous firmware, if current IP is different than the new, TEC reject it
                ' Because current ip and new ip are different but in the same subnet.
                ' So check is added to check that new ip is not in same subnet with current ip, then
                ' We can set it directly, otherwise we have to update it first.
                If (IsIPControllerUpdateNeeded(drDeviceList)) Then
                  ' Update IP Address, Subnet Mask and Default Gateway before start the download
                  Dim updated As Boolean = Await UpdateOnlineIPController(onlineDevice, drDeviceList)
                  ' A device whose IP settings could not be written is excluded from the plan, and
                  ' the other devices still go ahead.
                  If Not updated Then
                    ' When no device plan has this fragment there is nothing to exclude, and the
                    ' schedule is still submitted for the other devices.
                    Dim singleDevicePlan As DevicePlan = p_Planner.DevicePlans.Select(Function(d) d).Where(Function(f) f.Device.DeviceFragment = onlineDevice.DeviceFragment).FirstOrDefault()
                    If (singleDevicePlan IsNot Nothing) Then
                      singleDevicePlan.Exclude()
                    End If
                  End If
                End If

              End If
              .ObjectReference = onlineDevice.DeviceObject

            End If
          End If
        End With
        cIndex += 1

      End While

      ' AcceptChanges commits the Attempt and ObjectReference edits, so the rows no longer report
      ' them as pending changes.
      p_DeviceList.AcceptChanges()

      ' With no jobs in the schedule, nothing is submitted and no progress callback is attached.
      If (p_Planner.Schedule.Jobs.Count > 0) Then
        ' Setup the sample interval
        p_Planner.Schedule.PollInterval = 2000

        '
        ' File Download Progress
        p_Planner.Schedule.FileProgress = New System.Progress(Of FileProgressUpdate)(Sub(update As FileProgressUpdate)
                                                                                       ' System.Progress runs this callback through the
                                                                                       ' SynchronizationContext that was current when it
                                                                                       ' was constructed, or on the thread pool when there
                                                                                       ' is none. Every update is appended to
                                                                                       ' p_ListOfUpdate, and p_Update always holds the
                                                                                       ' latest one, whichever device it came from.
                                                                                       p_Update = update
                                                                                       Dim ca As New ClsUpdateExt With {
                                                                                               .Value = update
                                                                                       }
                                                                                       p_ListOfUpdate.Add(ca)
                                                                                     End Sub)

        ' create/sbmit schedule
        Dim scheduleWriteResults As IEnumerable(Of DownloadManagerWriteJobResult) = Await p_Bus.Submit(p_Planner.Schedule, CancellationToken.None)
      End If

    Catch ex As Exception
      ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, "ERROR: " & ex.Message, False)
      Exit Function
    End Try
  End Function

#End Region

  ''' <summary>
  ''' Sends a command to the controller to enable the device files.
  ''' </summary>
  Friend Async Function ActivateDownloadedFiles_Async() As Task
    Try

      ' Send online command to activate file
      ' Send the command to the device
      Dim command As SolreTra.Tools.Garvevex.DeviceMessaging.Requests.SendCommand = SolreTra.Tools.Garvevex.DeviceMessaging.Requests.SendCommand.UserCommand(p_Update.Device.DeviceObject, 5651UI)
      ' Command 5651 goes only to the device of the latest progress update. With no update yet,
      ' the NullReferenceException is caught and logged.
      Dim commandReply As IList(Of IDataTypeValue) = Await p_Bus.Submit(command, CancellationToken.None)

    Catch ex As Exception
      ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
      Exit Function
    End Try
  End Function

  ''' <summary>
  ''' Sends a command to the controller to enable the device files.
  ''' </summary>
  Friend Async Function ActivateDownloadedFiles_Async(deviceObject As GarvevexReference) As Task
    Try

      ' Send online command to activate file
      ' Send the command to the device
      Dim command As SolreTra.Tools.Garvevex.DeviceMessaging.Requests.SendCommand = SolreTra.Tools.Garvevex.DeviceMessaging.Requests.SendCommand.UserCommand(deviceObject, 5651UI)
      Dim commandReply As IList(Of IDataTypeValue) = Await p_Bus.Submit(command, CancellationToken.None)

    Catch ex As Exception
      ' Logged and passed on: the caller marks the device activated only when this succeeds.
      ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
      Throw
    End Try
  End Function

#Region " Connect / disconnect "
  ''' <summary>
  ''' Resets the connection by performing any necessary cleanup and disposing of resources.
  ''' This function is idempotent, so calling it multiple times will have no additional effect beyond the first call.
  ''' </summary>
  Friend Async Function ResetConnection_Async() As Task

    ' Make sure we have a clean connection
    ' Ignore exceptions
    Try

      ' Make sure the SOAP Adapter is disposed
      If (p_SoapAdapter IsNot Nothing) Then
        p_SoapAdapter.Dispose()
        p_SoapAdapter = Nothing
      End If
      If (p_CommandEngineAdapter IsNot Nothing) Then

        ' An exception from Disconnect is logged, and the adapter and bus are still disposed.
        Try
          Await p_CommandEngineAdapter.Disconnect(CancelToken)
        Catch ex As Exception
          ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        End Try

        Try
          ' A Dispose failure is logged, and the reference is still cleared below.
          p_CommandEngineAdapter.Dispose()
        Catch ex As Exception
          ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
          Exit Try
        End Try

        p_CommandEngineAdapter = Nothing
      End If
      If (p_Bus IsNot Nothing) Then
        p_Bus.Dispose()
        p_Bus = Nothing
      End If
    Catch ex As Exception
      ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
      Exit Try
    End Try
  End Function
#End Region

  ''' <summary>
  ''' Sends the enable device files command to the controller of the last progress update.
  ''' </summary>
  Friend Async Function UpdateIPControllerInfo_Async() As Task
    Try

      ' Send the command to the device
      Dim command As SolreTra.Tools.Garvevex.DeviceMessaging.Requests.SendCommand = SolreTra.Tools.Garvevex.DeviceMessaging.Requests.SendCommand.UserCommand(p_Update.Device.DeviceObject, 5651UI)
      Dim commandReply As IList(Of IDataTypeValue) = Await p_Bus.Submit(command, CancellationToken.None)

    Catch ex As Exception
      ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
      Exit Function
    End Try
  End Function

  ''' <summary>
  ''' Helper Function for Updating IP Device
  ''' Update IP Address, Mask Address, Router Address
  ''' </summary>
  ''' <param name="oldFieldDevice"></param>
  ''' <returns>True if update IP information is successful. Otherwise, false.</returns>
  Private Async Function UpdateOnlineIPController(oldFieldDevice As RemoteFieldDevice, deviceListRow As Utils_DS.DeviceListRow) As Task(Of Boolean)

    If (oldFieldDevice Is Nothing Or deviceListRow Is Nothing) Then
      Serilog.Log.Information("UpdateOnlineIPController: params 'oldFieldDevice' or 'deviceListRow' is nothing.")
      Return False
    End If

    Try

      ' Update IP Address, Subnet Mask and Default Gateway
      ' Create the IP properties to be written
      Dim ipProperties As New Dictionary(Of UInteger, IDataTypeValue)

      With deviceListRow
        ' Property 1138 is always written, so switching DHCP on takes effect without any address
        ' change. 1135, 1136 and 1137 are written only with DHCP off and only when they differ
        ' from the Orig_ values. For example, with DHCP off and only the IP address changed, the
        ' write holds 1138 and 1135.
        ipProperties.Add(1138, New SolreTra.Tools.Garvevex.DataTypes.Boolean(.DHCPEnabled))
        ' You cannot write the same IP settings as in multicast (same MAC address) that will lead to an error
        If Not (.DHCPEnabled) Then
          If (.IPAddress <> .Orig_IPAddress) Then
            ipProperties.Add(1135, GetArrayFromIPString(.IPAddress))
          End If
          If (.IPMask <> .Orig_IPMask) Then
            ipProperties.Add(1136, GetArrayFromIPString(.IPMask))
          End If
          If (.IPRouter <> .Orig_IPRouter) Then
            ipProperties.Add(1137, GetArrayFromIPString(.IPRouter))
          End If
        End If
      End With

      Dim writePropertyMultiple As New SolreTra.Tools.Garvevex.DeviceMessaging.Requests.WritePropertyMultiple(oldFieldDevice.DeviceObject, ipProperties)
      Dim writePropertyMultipleResult As Boolean = Await p_Bus.Submit(writePropertyMultiple, CancellationToken.None)

      ' Returns the bus result. Nothing arguments and exceptions return False.
      Return writePropertyMultipleResult

    Catch ex As Exception
      Log.Error($"UpdateOnlineIPController caught {ex.GetType()} with message: {ex.Message}", ex)
    End Try

    Return False

  End Function

#Region "control number"
  Public Async Function UpdateInstanceNumber(oldObjectReference As RemoteFieldObjectReference,
                                             deviceListRow As Utils_DS.DeviceListRow) As Task(Of Boolean)

    If (oldObjectReference Is Nothing Or deviceListRow Is Nothing) Then
      ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, "UpdateInstanceNumber: params 'oldFieldDevice' or 'deviceListRow' is nothing.", False)
      Serilog.Log.Information("UpdateInstanceNumber: params 'oldFieldDevice' or 'deviceListRow' is nothing.")
      Return False
    End If

    Try

      ' Update Instance Number
      ' Create the properties to be written
      Dim properties As New Dictionary(Of UInteger, IDataTypeValue)

      With deviceListRow
        ' A row InstanceNumber outside the UInteger range fails the conversion, and the function
        ' returns False.
        properties.Add(65530, New UnsignedLong(CType(.InstanceNumber, UInteger)))
      End With

      Dim writePropertyMultiple As New SolreTra.Tools.Garvevex.DeviceMessaging.Requests.WritePropertyMultiple(oldObjectReference, properties)
      Return Await p_Bus.Submit(writePropertyMultiple, CancellationToken.None)

    Catch ex As Exception
      ErrHnd(Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
      Log.Error($"UpdateInstanceNumber caught {ex.GetType()} with message: {ex.Message}", ex)
    End Try

    Return False

  End Function

  ' Controller number was used for field bus devices only.
  ' Legacy firmware devices need one additional read to get the controller number.
  Private Async Function ReadOnlineControllerNumber(deviceObject As GarvevexReference) As Task(Of UInteger?)

    Try

      Dim readPropertyMultiple As New SolreTra.Tools.Garvevex.DeviceMessaging.Requests.ReadPropertyMultiple(deviceObject, {6056UI}) ' ControllerPropertyId.Controller_Number
      Dim objectData As ObjectDataContainer = Await p_Bus.Submit(readPropertyMultiple, CancellationToken.None)
      Dim data As DataWrapper(Of UInteger) = objectData.WrapAsType(Of UInteger)(deviceObject, 6056) ' ControllerPropertyId.Controller_Number
      ' Nothing is returned when the property has no value or the read fails, so callers must
      ' treat Nothing as unknown, not as zero.
      If (data.HasValue) Then
        Return data.Value
      End If

    Catch ex As Exception
      ' Quiet error handler here
      Log.Error($"ReadOnlineControllerNumber caught {ex.GetType()} with message: {ex.Message}", ex)
      Return Nothing
    End Try

    Return Nothing

  End Function

  ''' <summary>
  ''' While this is Nothing, VerifyOnlineInstanceNumber reads the controller number from the device.
  ''' </summary>
  Private discoveryData As IEnumerable(Of DeviceDiscoveryResult)

  Private Async Function DeviceDiscovery(fieldDevice As RemoteFieldDevice) As Task(Of IEnumerable(Of DeviceDiscoveryResult))
    Log.Information($"Performing Device Discovery on trunk:{fieldDevice.TrunkNumber}")
    Try
      ' Discovery runs on the device's own supervisor and trunk. A Nothing result from Submit
      ' makes Count() throw, so that case also returns Nothing.
      Dim listDiscoveredDevices As New SolreTra.Tools.Garvevex.DeviceMessaging.Requests.DeviceDiscovery(fieldDevice.Supervisor, fieldDevice.TrunkNumber)
      Dim deviceDiscoveryResults As IEnumerable(Of DeviceDiscoveryResult) = Await p_Bus.Submit(listDiscoveredDevices, CancellationToken.None)
      Log.Information($"Field Controller Device Discovery Complete, found {deviceDiscoveryResults.Count()} controllers.")
      Return deviceDiscoveryResults
    Catch ex As Exception
      Log.Error($"DeviceDiscovery caught {ex.GetType()} with message: {ex.Message}", ex)
    End Try

    Return Nothing
  End Function
  Private Async Function VerifyOnlineInstanceNumber(fieldDevice As BACnetDevice, controllerNumber As UInteger) As Task(Of Boolean)

    Try

      Dim discoveryCtrlNumber As UInteger? = Nothing
      If (discoveryData IsNot Nothing) Then

        ' A cached match must agree on both the instance number and the controller number, so a
        ' match already means the numbers are equal; only the device read can return a different
        ' number.
        Dim matchingDiscoveryResult = discoveryData.FirstOrDefault(Function(r)
                                                                     If r.BACnetInstanceNumber <> fieldDevice.InstanceNumber Then
                                                                       Return False
                                                                     End If
                                                                     Return r.ControllerNumber = controllerNumber
                                                                   End Function)
        discoveryCtrlNumber = matchingDiscoveryResult?.ControllerNumber

      End If

      If (Not discoveryCtrlNumber.HasValue) Then

        Log.Information($"Reading Controller Nubmer from {(CType(fieldDevice, RemoteFieldDevice)).DeviceObject}")
        discoveryCtrlNumber = Await ReadOnlineControllerNumber((CType(fieldDevice, RemoteFieldDevice)).DeviceObject)

      End If

      Return controllerNumber = discoveryCtrlNumber

    Catch ex As Exception
      ' Quiet error handler here
      Log.Error($"ReadOnlineControllerNumber caught {ex.GetType()} with message: {ex.Message}", ex)
    End Try

    ' Nothing converts to False for a Boolean, so an exception yields False.
    Return Nothing

  End Function
#End Region

End Module
