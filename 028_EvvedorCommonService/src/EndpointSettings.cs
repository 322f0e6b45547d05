#region "Namespace of project"

using System;
using System.ServiceModel;
using System.ServiceModel.Description;
using Evvedor.Common.Configuration;

#endregion " Namespace of project"

namespace Evvedor.Common.Service
{
    /// <summary>
    ///     Used to set the endpoint settings for the licensing service.
    /// </summary>
    public static class EndpointSettings
    {
        #region "Constants"

        /// <summary>
        ///     Default Max BufferPool Size
        /// </summary>
        private const int DefaultMaxBufferPoolSize = 524288;

        /// <summary>
        ///     Default Max Buffer Size
        /// </summary>
        private const int DefaultMaxBufferSize = 65536;

        /// <summary>
        ///     Default Max Concurrent Instances
        /// </summary>
        private const int DefaultMaxConcurrentInstances = 10;

        /// <summary>
        ///     Default Max Connections
        /// </summary>
        private const int DefaultMaxConnections = 10;

        /// <summary>
        ///     Default Max Received MEssage Size
        /// </summary>
        private const int DefaultMaxReceivedMessageSize = 65536;

        /// <summary>
        ///     Name of In-Proc client endpoint address to contact the licensing service .
        /// </summary>
        private const string LicenseClientEndPointAddress = "net.pipe://localhost/CLC/LicensingService";

        /// <summary>
        ///     The name of the licensing service.
        /// </summary>
        private const string LicensingServiceName = "Common Licensing Component";

        #endregion " Constants"

        #region " Fields"

        /// <summary>
        ///     Binding details of the licensing service
        /// </summary>
        private static readonly NetNamedPipeBinding BindingDetails = new NetNamedPipeBinding();

        /// <summary>
        ///     Default Service close timeout set to 2 minutes.
        /// </summary>
        private static readonly TimeSpan DefaultServiceCloseTimeout = new TimeSpan(0, 2, 0);

        /// <summary>
        ///     Default Service open timeout set to 2 minutes.
        /// </summary>
        private static readonly TimeSpan DefaultServiceOpenTimeout = new TimeSpan(0, 2, 0);

        /// <summary>
        ///     Default Service receive timeout set to 2 minutes.
        /// </summary>
        private static readonly TimeSpan DefaultServiceReceiveTimeout = new TimeSpan(0, 2, 0);

        /// <summary>
        ///     Default Service send timeout set to 2 minutes.
        /// </summary>
        private static readonly TimeSpan DefaultServiceSendTimeout = new TimeSpan(0, 2, 0);

        /// <summary>
        ///     Service Throttling Behaviors.
        /// </summary>
        private static readonly ServiceThrottlingBehavior ServiceThrottlingBehavior = new ServiceThrottlingBehavior
            { MaxConcurrentInstances = AppSettings.GetIntValue("ServiceMaxConcurrentInstances", DefaultMaxConcurrentInstances) };

        #endregion " Fields"

        #region " Properties"

        /// <summary>
        ///     Get the In-proc Named Pipe client name.
        /// </summary>
        public static string ClientEndPointAddress => AppSettings.GetStringValue("LicenseServiceEndPointAddress", LicenseClientEndPointAddress);

        /// <summary>
        ///     Service Communication Binding.
        /// </summary>
        public static System.ServiceModel.Channels.Binding ServiceBinding =>
            ClientEndPointAddress.StartsWith("net.tcp:") ? GetTcpBindingDetails() : (System.ServiceModel.Channels.Binding)GetBindingDetails();

        /// <summary>
        ///     The name of the licensing service.
        /// </summary>
        public static string ServiceName => LicensingServiceName;

        /// <summary>
        ///     Service Throttling properties
        /// </summary>
        public static ServiceThrottlingBehavior ThrottlingBehavior => ServiceThrottlingBehavior;

        #endregion " Properties"

        #region " Private Method(s)"

        /// <summary>
        ///     Get the binding details for the licensing service.
        /// </summary>
        /// <returns>Instance of the NetNamePipeBinding</returns>
        private static NetNamedPipeBinding GetBindingDetails()
        {
            // Every call to ServiceBinding rewrites this one shared binding instance, so each
            // caller receives the same object, and a later call overwrites any change a caller
            // made. Values read from configuration are applied again on each access.
            BindingDetails.Security.Mode = NetNamedPipeSecurityMode.Transport;
            // Transport security with EncryptAndSign means both ends of the pipe must agree on
            // this mode, so the client and the service should take their binding from this same
            // property.
            BindingDetails.Security.Transport.ProtectionLevel = System.Net.Security.ProtectionLevel.EncryptAndSign;
            BindingDetails.TransactionFlow = false;
            // With buffered transfer, a whole message is held in memory, so MaxBufferSize and
            // MaxReceivedMessageSize below limit what can be exchanged. With the defaults, that
            // limit is 65536 bytes.
            BindingDetails.TransferMode = TransferMode.Buffered;
            // This setting only matters if TransactionFlow is enabled, and the line above disables
            // it.
            BindingDetails.TransactionProtocol = TransactionProtocol.OleTransactions;
            BindingDetails.HostNameComparisonMode = HostNameComparisonMode.StrongWildcard;

            // Each timeout falls back to two minutes when its setting is absent. A configured
            // value replaces that default for this one timeout only.
            BindingDetails.OpenTimeout = AppSettings.GetTimeSpanValue("ServiceOpenTimeout", DefaultServiceOpenTimeout);
            BindingDetails.CloseTimeout = AppSettings.GetTimeSpanValue("ServiceCloseTimeout", DefaultServiceCloseTimeout);
            BindingDetails.ReceiveTimeout = AppSettings.GetTimeSpanValue("ServiceReceiveTimeout", DefaultServiceReceiveTimeout);
            BindingDetails.SendTimeout = AppSettings.GetTimeSpanValue("ServiceSendTimeout", DefaultServiceSendTimeout);

            // The pool default of 524288 bytes is eight times the 65536-byte message default.
            BindingDetails.MaxBufferPoolSize = AppSettings.GetIntValue("ServiceMaxBufferPoolSize", DefaultMaxBufferPoolSize);
            // For a buffered binding, WCF requires MaxBufferSize to equal MaxReceivedMessageSize,
            // so if either setting is overridden, the other needs the same value.
            BindingDetails.MaxBufferSize = AppSettings.GetIntValue("ServiceMaxBufferSize", DefaultMaxBufferSize);
            BindingDetails.MaxReceivedMessageSize = AppSettings.GetIntValue("ServiceMaxReceivedMessageSize", DefaultMaxReceivedMessageSize);
            // This caps pooled pipe connections, and its default of 10 matches the throttling
            // default for concurrent instances.
            BindingDetails.MaxConnections = AppSettings.GetIntValue("ServiceMaxConnections", DefaultMaxConnections);

            return (BindingDetails);
        }

        /// <summary>
        ///     The same binding over TCP, for a net.tcp address set in LicenseServiceEndPointAddress
        ///     (Mono serves no named pipes). Streamed, so Mono serves it without sessions: its listener loses a
        ///     session's connection that comes in while an earlier session closes, and that caller waits forever.
        /// </summary>
        private static NetTcpBinding GetTcpBindingDetails()
        {
            var binding = new NetTcpBinding(SecurityMode.Transport)
            {
                TransactionFlow = false,
                TransferMode = TransferMode.Streamed,
                HostNameComparisonMode = HostNameComparisonMode.StrongWildcard,
                OpenTimeout = AppSettings.GetTimeSpanValue("ServiceOpenTimeout", DefaultServiceOpenTimeout),
                CloseTimeout = AppSettings.GetTimeSpanValue("ServiceCloseTimeout", DefaultServiceCloseTimeout),
                ReceiveTimeout = AppSettings.GetTimeSpanValue("ServiceReceiveTimeout", DefaultServiceReceiveTimeout),
                SendTimeout = AppSettings.GetTimeSpanValue("ServiceSendTimeout", DefaultServiceSendTimeout),
                MaxBufferPoolSize = AppSettings.GetIntValue("ServiceMaxBufferPoolSize", DefaultMaxBufferPoolSize),
                MaxBufferSize = AppSettings.GetIntValue("ServiceMaxBufferSize", DefaultMaxBufferSize),
                MaxReceivedMessageSize = AppSettings.GetIntValue("ServiceMaxReceivedMessageSize", DefaultMaxReceivedMessageSize),
                MaxConnections = AppSettings.GetIntValue("ServiceMaxConnections", DefaultMaxConnections)
            };
            binding.Security.Transport.ProtectionLevel = System.Net.Security.ProtectionLevel.EncryptAndSign;
            return binding;
        }

        #endregion " Private Method(s)"
    }
}
