using SolreTra.Tools.Garvevex.DataTypes;
using SolreTra.Tools.Garvevex.DeviceMessaging.Mce.Handlers;
using SolreTra.Tools.Garvevex.DeviceMessaging.Requests;
using SolreTra.Tools.Garvevex.DeviceMessaging.Xml;
using SolreTra.Tools.Switchboard;
using Microsoft.Extensions.Logging;
using System;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading.Tasks.Dataflow;
using System.Xml.Linq;
using System.Threading;
using System.Threading.Tasks;
using Array = SolreTra.Tools.Garvevex.DataTypes.Array;
using Convert = SolreTra.Tools.Garvevex.DataTypes.Convert;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Mce
{
    /// <summary>
    /// A client written to communicate with MCE driver
    /// </summary>
    public class GarvevexCommandEngineAdapter : Adapter
    {
        /// <summary>
        /// Constructs a new instance of the <see cref="GarvevexCommandEngineAdapter"/> for using with an MCE 
        /// that will be able to transmit data on a BACnet Network and be routed by the given BACnet Router.
        /// </summary>
        /// <returns>An adapter for routed BACnetIP devices</returns>
        /// <param name="loggerFactory">A factory used to create loggers.</param>
        /// <param name="networkInterface">An interface that is configured for BACnet communication.</param>
        /// <param name="bacnetRouter">A BACnet Router to send BACnet Commands to.</param>
        /// <param name="bacnetNetworkNumber">The network number the BACnet Router will be attached to.</param>
        /// <param name="bacnetIpPort">The configured BACnet/IP Port number for the network interface card.</param>
        public static GarvevexCommandEngineAdapter RoutedBACnetIP(ILoggerFactory loggerFactory, IPAddress networkInterface, ushort bacnetIpPort, IPAddress bacnetRouter, ushort bacnetNetworkNumber)
        {
            // Zero is rejected because a routed link needs a real network number; the direct
            // factory passes zero to mean no router.
            if (0 == bacnetNetworkNumber)
            {
                throw new ArgumentOutOfRangeException("bacnetNetworkNumber", "Network Number must be non-zero");
            }
            return new GarvevexCommandEngineAdapter(new MceNativeMethods(), loggerFactory, networkInterface, bacnetIpPort, bacnetRouter, bacnetNetworkNumber);
        }

        /// <summary>
        /// Constructs a new instance of the <see cref="GarvevexCommandEngineAdapter"/> for using with an MCE 
        /// that will be able to transmit data on a BACnet Network and be routed by the given BACnet Router.
        /// </summary>
        /// <returns>An adapter for routed BACnetIP devices</returns>
        /// <param name="loggerFactory">A factory used to create loggers.</param>
        /// <param name="networkInterface">An interface that is configured for BACnet communication.</param>
        /// <param name="bacnetRouter">A BACnet Router to send BACnet Commands to.</param>
        /// <param name="bacnetNetworkNumber">The network number the BACnet Router will be attached to.</param>
        public static GarvevexCommandEngineAdapter RoutedBACnetIP(ILoggerFactory loggerFactory, IPAddress networkInterface, IPAddress bacnetRouter, ushort bacnetNetworkNumber)
        {
            return RoutedBACnetIP(loggerFactory, networkInterface, BACnetDefaultUdpPort, bacnetRouter, bacnetNetworkNumber);
        }

        /// <summary>
        /// Constructs a new instance of the <see cref="GarvevexCommandEngineAdapter"/> for using with an MCE 
        /// that will be able to transmit data on a BACnet/IP network
        /// </summary>
        /// <returns>An adapter for direct BACnetIP devices</returns>
        /// <param name="loggerFactory">A factory used to create loggers.</param>
        /// <param name="networkInterface">An interface that is configured for BACnet communication.</param>
        /// <param name="bacnetIpPort">The configured BACnet/IP Port number for the network interface card.</param>
        public static GarvevexCommandEngineAdapter DirectBACnetIP(ILoggerFactory loggerFactory, IPAddress networkInterface, ushort bacnetIpPort)
        {
            // A null router and network number zero select direct mode; the constructor skips the
            // router checks when the router is null.
            return new GarvevexCommandEngineAdapter(new MceNativeMethods(), loggerFactory, networkInterface, bacnetIpPort, null, 0);
        }

        /// <summary>
        /// Constructs a new instance of the <see cref="GarvevexCommandEngineAdapter"/> for using with an MCE 
        /// that will be able to transmit data on a BACnet/IP network
        /// </summary>
        /// <returns>An adapter for direct BACnetIP devices</returns>
        /// <param name="loggerFactory">A factory used to create loggers.</param>
        /// <param name="networkInterface">An interface that is configured for BACnet communication.</param>
        public static GarvevexCommandEngineAdapter DirectBACnetIP(ILoggerFactory loggerFactory, IPAddress networkInterface)
        {
            return DirectBACnetIP(loggerFactory, networkInterface, BACnetDefaultUdpPort);
        }

        /// <summary>
        /// MceDevice and the device inside MceDownloadManager are separate instances built from the
        /// same two strings.
        /// </summary>
        internal static readonly GarvevexDevice MceDevice = new GarvevexDevice("BIP", "BIP");
        internal static readonly GarvevexObjectReference MceDownloadManager = new GarvevexObjectReference(new GarvevexDevice("BIP", "BIP"), "BacnetIP DL.DownloadManager");
        internal static readonly GarvevexObjectReference MceDeviceObject = MceDevice.DeviceObject;

        /// <summary>
        /// Every native call goes through this block, so at most one call into the engine runs at a
        /// time, in the order it was queued.
        /// </summary>
        private ActionBlock<Action> ActionQueueBlock;

        /// <summary>
        /// The BACnet IP port for the network interface card.
        /// </summary>
        public const ushort BACnetDefaultUdpPort = 47808; // IPPORT_BAC == 0xBAC0

        /// <summary>
        /// The value passed to MceStartup and the result that means success are the same constant.
        /// </summary>
        internal const int MceStartupResponseSuccess = 0;
        internal const int MceStartupResponseInUse = 1;
        internal const int ConnectNetworkCommand = 167;
        internal const int DisconnectNetworkCommand = 168;
        internal const int ConnectionStatusCommand = 213;

        private readonly IMceNativeMethods Mce;
        private ConnectionStatus LastConnectionStatus;
        private DataLinkErrorCode LastDLErrorCode;
        /// <summary>
        /// Connected and MceStartupCalled are 0/1 flags flipped with Interlocked.Exchange, so
        /// concurrent calls see exactly one winner.
        /// </summary>
        private volatile int Connected = 0;
        private volatile int MceStartupCalled = 0;

        /// <summary>
        /// The options used to serialize elements sent over the Garvevex Command Engine.
        /// Enabling formatting makes them more reader-friendly but decreases performance and is only recommended for testing purposes.
        /// </summary>
        public SaveOptions XmlSerializationOptions { get; set; } = SaveOptions.DisableFormatting;

        /// <summary>
        /// Only IPv4 is accepted because each address is sent to the engine as its raw bytes in an
        /// octet array.
        /// </summary>
        public GarvevexCommandEngineAdapter(IMceNativeMethods mce, ILoggerFactory loggerFactory, IPAddress networkInterface, ushort bacnetIpPort, IPAddress bacnetRouter, ushort bacnetNetworkNumber)
            : base(loggerFactory)
        {
            Mce = mce ?? throw new ArgumentNullException(nameof(mce));
            NetworkInterface = networkInterface ?? throw new ArgumentNullException(nameof(networkInterface));
            if (NetworkInterface.AddressFamily != AddressFamily.InterNetwork)
            {
                throw new ArgumentException("Only IPv4 Addresses are accepted", nameof(networkInterface));
            }
            if (null != bacnetRouter)
            {
                if (bacnetRouter.AddressFamily != AddressFamily.InterNetwork)
                {
                    throw new ArgumentException("Only IPv4 Addresses are accepted", nameof(bacnetRouter));
                }
                BACnetRouter = bacnetRouter;
            }
            // This always overwrites the 65001 property default, so a direct adapter reports a
            // network number of 0, not 65001.
            BACnetNetworkNumber = bacnetNetworkNumber;

            if (0 == bacnetIpPort)
            {
                throw new ArgumentOutOfRangeException("bacnetIpPort", "IP Port must be non-zero");
            }
            BACnetIPPort = bacnetIpPort;

            // MaxDegreeOfParallelism = 1 serializes native calls; when Canceller is cancelled the
            // block stops and queued actions are dropped.
            ActionQueueBlock = new ActionBlock<Action>(action => action(), new ExecutionDataflowBlockOptions
            {
                MaxDegreeOfParallelism = 1,
                EnsureOrdered = true,
                SingleProducerConstrained = false,
                CancellationToken = Canceller.Token
            });
        }

        /// <summary>
        /// Indicates the address of the BACnet Router used when attempting to connect to BACnetIP 
        /// field controllers using MSTP addressing.
        /// </summary>
        public IPAddress BACnetRouter { get; }

        /// <summary>
        /// The network number the router is on.
        /// </summary>
        public virtual int? BACnetNetworkNumber { get; } = 65001;

        /// <summary>
        /// The BACnet IP port for the network interface
        /// </summary>
        public ushort BACnetIPPort { get; }

        /// <summary>
        /// The network interface to communicate through
        /// </summary>
        public IPAddress NetworkInterface { get; }

        /// <summary>
        /// <see cref="MstpDataLinkBusType"/>
        /// </summary>
        public MstpDataLinkBusType? BusType { get; private set; }

        /// <summary>
        /// Null, or the device instance of your field controller.
        /// </summary>
        public MstpDevice FieldController { get; private set; }

        private int _PollInterval = 1000;
        /// <summary>
        /// The number of ms to wait between successive polling calls for a pending request. Default is 1 second.
        /// </summary>
        public int PollInterval
        {
            get
            {
                return _PollInterval;
            }
            set
            {
                // Zero is allowed and makes the status loops poll again with no delay between
                // calls.
                if(value < 0)
                {
                    throw new ArgumentOutOfRangeException("Only non-negative values are accepted for PollInterval");
                }
                _PollInterval = value;
            }
        }

        private System.Threading.CancellationTokenSource Canceller = new System.Threading.CancellationTokenSource();

        /// <inheritdoc />
        public async override System.Threading.Tasks.Task Validate(CancellationToken cancellationToken)
        {
            await Connect(cancellationToken).ConfigureAwait(false);
        }

        /// <summary>
        /// Establishes the session with the MCE.
        /// <returns>Awaitable task</returns>
        /// </summary>
        public async Task Connect(CancellationToken cancellationToken)
        {
            ThrowIfDisposed();
            // The flag is set before the link is up, so a second Connect returns at once while
            // the first is still waiting; a failed attempt clears it again.
            if (1 == Interlocked.Exchange(ref Connected, 1))
            {
                return;
            }
            // The engine has to be started before the first command is sent; it is only started
            // once per adapter.
            try
            {
                InitMce();
                var connectRequest = CreateConnectCommand();
                var element = CommandMarshaller.Build(connectRequest);
                CommandMarshaller.ParseResponse(await MceSendCommand(MceDeviceObject, element, cancellationToken, "Connect").ConfigureAwait(false), connectRequest);
                // Status is polled until it leaves Connecting; if it keeps reporting Connecting,
                // this runs until cancelled.
                do
                {
                    await CheckConnectionSessionStatus(cancellationToken).ConfigureAwait(false);
                    if (LastConnectionStatus == ConnectionStatus.Connecting)
                    {
                        await Task.Delay(_PollInterval, cancellationToken).ConfigureAwait(false);
                    }
                }
                while (LastConnectionStatus == ConnectionStatus.Connecting);
            }
            catch
            {
                Connected = 0;
                throw;
            }
            finally
            {
                Log.LogDebug($"StartSession final result: {LastConnectionStatus}");
            }

            // Any final state other than Connected, such as a refusal, throws with the last
            // data-link error code from the status reply.
            if (LastConnectionStatus != ConnectionStatus.Connected)
            {
                Connected = 0;
                throw new NoConnectionEstablishedException(LastDLErrorCode);
            }
        }

        /// <summary>
        /// Tears down session with the MCE.
        /// <returns>Awaitable task</returns>
        /// </summary>
        public async Task Disconnect(CancellationToken cancellationToken)
        {
            ThrowIfDisposed();
            // Returns without doing anything unless Connect has set the flag, so calling it twice
            // or before connecting sends no command.
            if (0 == Interlocked.Exchange(ref Connected, 0))
            {
                return;
            }

            try
            {
                var disconnectRequest = SendCommand.InternalCommand(MceDeviceObject, DisconnectNetworkCommand, new UnsignedShort(0));
                var element = CommandMarshaller.Build(disconnectRequest);
                // The disconnect request carries no error handler and its response is parsed
                // against a null request.
                CommandMarshaller.ParseResponse(await MceSendCommand(MceDeviceObject, element, cancellationToken, "Disconnect").ConfigureAwait(false), null);
                // Loops until NotConnected is reported, pausing PollInterval milliseconds between
                // polls.
                do
                {
                    await CheckConnectionSessionStatus(cancellationToken).ConfigureAwait(false);
                    if (LastConnectionStatus != ConnectionStatus.NotConnected)
                    {
                        await Task.Delay(_PollInterval, cancellationToken).ConfigureAwait(false);
                    }
                }
                while (LastConnectionStatus != ConnectionStatus.NotConnected);
            }
            finally
            {
                Log.LogDebug($"EndSession final result: {LastConnectionStatus}");
            }
        }
        protected virtual SendCommand CreateConnectCommand()
        {
            var gatewayAddress = BACnetRouter ?? IPAddress.Any;
            var connectRequest = SendCommand.InternalCommand(MceDeviceObject, ConnectNetworkCommand, new IDataTypeValue[] {
                IPToArray(gatewayAddress),
                Convert.ToUnsignedShort(BACnetIPPort),
                Convert.ToUnsignedShort(BACnetNetworkNumber),
                IPToArray(NetworkInterface),
                IPToArray(IPAddress.Any)
            });
            // A non-zero engine error code becomes an MceCommandException through this handler.
            connectRequest.ErrorHandler = MceErrorHandler;
            return connectRequest;
        }
        protected override void PostHandlers(Bus bus)
        {
            base.PostHandlers(bus);
            bus.RegisterAssembly(typeof(GarvevexReference).Assembly);
        }

        internal async Task<XElement> MceReadAttributes(XElement element, CancellationToken cancellationToken)
        {
            ThrowIfDisposed();
            var toMce = element.ToString(XmlSerializationOptions);
            Log.LogInformation("MceReadAttributes   ToMCE: " + toMce);
            // The element is serialized again inside the queued lambda, so the text that was
            // logged and the text that is sent are built separately.
            var responseString = await Enqueue(() => Mce.ReadAttributes(element.ToString(XmlSerializationOptions)), cancellationToken).ConfigureAwait(false);
            XElement response;
            try
            {
                response = XElement.Parse(responseString);
            }
            catch (Exception e)
            {
                Log.LogError("MceReadAttributes FromMCE: " + responseString);
                // A reply that is not well-formed XML is reported with the raw text so callers can
                // see what the engine returned.
                throw new UnexpectedDataException(responseString, e);
            }
            LogResponse(responseString, response, "MceReadAttributes", LogLevel.Information);
            return response;
        }

        internal async Task<XElement> MceWriteAttributes(XElement element, CancellationToken cancellationToken)
        {
            ThrowIfDisposed();
            var toMce = element.ToString(XmlSerializationOptions);
            Log.LogInformation("MceWriteAttributes   ToMCE: " + toMce);
            var responseString = await Enqueue(() => Mce.WriteAttributes(element.ToString(XmlSerializationOptions)), cancellationToken).ConfigureAwait(false);
            XElement response;
            try
            {
                response = XElement.Parse(responseString);
            }
            catch (Exception e)
            {
                Log.LogError("MceWriteAttributes FromMCE: " + responseString);
                throw new UnexpectedDataException(responseString, e);
            }
            LogResponse(responseString, response, "MceWriteAttributes", LogLevel.Information);
            return response;
        }

        internal async Task<XElement> MceSendCommand(GarvevexReference reference, XElement element, CancellationToken cancellationToken, string label = null)
        {
            return await MceSendCommand(reference, element, cancellationToken, LogLevel.Information, LogLevel.Information, label).ConfigureAwait(false);
        }

        internal async Task<XElement> MceSendCommand(GarvevexReference reference, XElement element, CancellationToken cancellationToken, LogLevel requestLogLevel, LogLevel responseLogLevel, string label = null)
        {
            ThrowIfDisposed();
            var toMce = element.ToString(XmlSerializationOptions);
            Log.Log(requestLogLevel, $"{nameof(MceSendCommand)} {label}   ToMCE: {reference} : {toMce}");
            var responseString = await Enqueue(() => Mce.SendCommand(reference.FullReference, element.ToString(XmlSerializationOptions)), cancellationToken).ConfigureAwait(false);
            XElement response;
            try
            {
                response = XElement.Parse(responseString);
            }
            catch (Exception e)
            {
                Log.LogError("MceSendCommand FromMCE: " + responseString);
                throw new UnexpectedDataException(responseString, e);
            }
            LogResponse(responseString, response, "MceSendCommand " + label, responseLogLevel);
            return response;
        }

        private void LogResponse(string response, XElement element, string label, LogLevel responseLogLevel)
        {
            // With formatting off the raw reply is logged as is; otherwise it is re-serialized so
            // the log follows the chosen options.
            if (XmlSerializationOptions.HasFlag(SaveOptions.DisableFormatting))
            {
                Log.Log(responseLogLevel, label + " FromMCE: " + response);
                return;
            }
            Log.Log(responseLogLevel, label + " FromMCE: " + element.ToString(XmlSerializationOptions));
        }

        private SendCommand CreateConnectionStatusCommand()
        {
            var request = SendCommand.InternalCommand(MceDeviceObject, ConnectionStatusCommand, new UnsignedShort(0));
            request.ErrorHandler = MceErrorHandler;
            return request;
        }

        private void InitMce()
        {
            // Cleared on failure further down so that a later Connect can try startup again.
            if (1 == Interlocked.Exchange(ref MceStartupCalled, 1))
            {
                return;
            }
            var startResult = Mce.MceStartup(MceStartupResponseSuccess);
            if (MceStartupResponseSuccess == startResult)
            {
                return;
            }
            MceStartupCalled = 0;
            if (MceStartupResponseInUse == startResult)
            {
                // Result 1 means the engine reports it is already in use; any other non-zero
                // result is reported with its number.
                throw new MceStartupException("The MCE DLL reports that is already in use by another resource.");
            }
            throw new MceStartupException($"The MCE returned {startResult} while starting.");
        }

        private async Task CheckConnectionSessionStatus(CancellationToken cancellationToken)
        {
            var statusRequest = CreateConnectionStatusCommand();
            var element = CommandMarshaller.Build(statusRequest);
            var result = CommandMarshaller.ParseResponse(await MceSendCommand(MceDeviceObject, element, cancellationToken, "Status").ConfigureAwait(false), statusRequest);
            try
            {
                var dataList = Convert.ToListDataType(result[0]);
                LastConnectionStatus = Convert.ChangeType<ConnectionStatus>(dataList[0]);
                LastDLErrorCode = Convert.ChangeType<DataLinkErrorCode>(dataList[1]);
                // Positions 2 and 4 of the status list are read only when a router is set;
                // position 3 is never read.
                if (BACnetRouter != null)
                {
                    BusType = Convert.ChangeType<MstpDataLinkBusType>(dataList[2]);
                    if (BusType == MstpDataLinkBusType.SensorActuator)
                    {
                        // A field controller is recorded only for a SensorActuator bus; it stays
                        // at its last value otherwise.
                        FieldController = new MstpDevice(Convert.ChangeType<byte>(dataList[4]));
                    }
                }
            }
            catch (Exception e)
            {
                // An index or conversion failure means the status reply did not have the expected
                // shape.
                throw new UnexpectedDataException(result, e);
            }
        }

        private async Task<string> Enqueue(Func<string> function, CancellationToken cancellationToken)
        {
            var tcs = new TaskCompletionSource<string>();
            using (var cts = CancellationTokenSource.CreateLinkedTokenSource(Canceller.Token, cancellationToken))
            {
                // The returned task completes as cancelled when the caller's token or Canceller
                // fires, even while the queued call is still running.
                cts.Token.Register(() => tcs.TrySetCanceled(cts.Token));
                if(!await ActionQueueBlock.SendAsync(() =>
                {
                    try
                    {
                        // Skips the native call if cancellation arrived while the action was
                        // waiting in the queue.
                        if (cts.IsCancellationRequested)
                        {
                            return;
                        }
                        var result = function();
                        tcs.TrySetResult(result);
                    }
                    catch (Exception e)
                    {
                        tcs.TrySetException(e);
                    }
                }, cancellationToken).ConfigureAwait(false))
                {
                    // SendAsync returns false once the block has been completed or cancelled, such
                    // as after CloseAsync or Dispose.
                    throw new TaskCanceledException("Cannot enqueue any more messages at this time");
                }
                return await tcs.Task;
            }
        }

        private static Array IPToArray(IPAddress ipAddress)
        {
            return new Array(DataType.UnsignedByte, ipAddress.GetAddressBytes().Select(b => (IDataTypeValue)Convert.ToUnsignedByte(b)));
        }

        private static void MceErrorHandler(uint errorCode, SendCommand command)
        {
            throw new MceCommandException(errorCode, command);
        }

        /// <summary>
        /// Closes the adapter by canceling any enqueued actions and completing any executing actions.
        /// </summary>
        public async Task CloseAsync()
        {
            // Cancelling first makes pending Enqueue calls finish as cancelled, and the block
            // drops actions it has not started.
            Canceller.Cancel();
            ActionQueueBlock.Complete();
            try
            {
                // Completion faults or is cancelled after the cancel above; that exception is
                // swallowed so closing does not throw.
                await ActionQueueBlock.Completion;
            }
            catch { }
        }

        #region IDisposable Support

        private bool disposedValue = false; // To detect redundant calls

        private void ThrowIfDisposed()
        {
            if (disposedValue)
            {
                throw new ObjectDisposedException("GarvevexCommandEngineAdapter");
            }
        }

        protected override void Dispose(bool disposeManaged)
        {
            if (!disposedValue)
            {
                // Set first, so every later public call throws ObjectDisposedException.
                disposedValue = true;
                if (disposeManaged)
                {
                    // Stops the queue before the engine is disposed; an action that is already
                    // running is not awaited here.
                    Canceller.Cancel();
                    ActionQueueBlock.Complete();
                    Mce.Dispose();
                    Canceller.Dispose();
                }
            }
        }

        #endregion IDisposable Support
    }
}
