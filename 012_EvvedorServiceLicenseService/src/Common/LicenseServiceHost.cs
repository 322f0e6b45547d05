using Evvedor.Common.Service;
using System;
using System.Linq;
using System.ServiceModel;
using Evvedor.Common.Logging;
using Evvedor.Common.Logging.Impl;
using Evvedor.Common.Dto.Services.ServiceContracts;
using System.ServiceModel.Dispatcher;
using Evvedor.Service.LicenseService.ServiceImplementations;
using System.ServiceModel.Description;
using System.ServiceModel.Channels;

namespace Evvedor.Service.LicenseService.Common
{
    /// <summary>
    /// LicenseService host class file.
    /// </summary>
    public class LicenseServiceHost
    {
        /// <summary>
        /// Logger instance
        /// </summary>
        private readonly ILogger logWriter;

        /// <summary>
        /// A flag to check to determine whether current channel listener was faulted.
        /// </summary>
        private bool channelListenerFaulted;

        /// <summary>
        /// A flag to check to determine whether current host was faulted.
        /// </summary>
        private bool hostFaulted;

        /// <summary>
        /// Initializes a new instance of the <see cref="LicenseServiceHost"/> class.
        /// </summary>
        public LicenseServiceHost()
        {
            channelListenerFaulted = false;
            hostFaulted = false;
            logWriter = Logger.Instance();
        }

        /// <summary>
        /// License Service host
        /// </summary>
        public ServiceHost ServiceHost { get; set; }

        /// <summary>
        /// Stop Service Host
        /// </summary>
        public void OnServiceStop()
        {
            logWriter.MethodLog("LicenseServiceStop");
            try
            {
                if (ServiceHost == null)
                {
                    return;
                }

                ServiceHost.Close();
                ServiceHost = null;
                logWriter.Warning("LicenseServiceStop", "Stopped the license service host.", string.Empty);
            }
            catch (Exception e)
            {
                logWriter.Warning("2", "OnServiceStop error occurred, Error: {0}", e.Message);
            }

            logWriter.MethodLog("LicenseServiceStop", false);
        }

        /// <summary>
        /// Start Service Host
        /// </summary>
        public void StartServiceEndPoint()
        {
            OnServiceStop();
            logWriter.MethodLog("StartServiceEndPoint");
            try
            {
                //Get the baseAddress for the service from the app config
                Uri uri = new Uri(EndpointSettings.ClientEndPointAddress);
                ServiceHost = new ServiceHost(typeof(LicenseManager), uri);

                ////Enable meta data publishing, this helps in generating the proxy in the client side.
                var metadataSettings = ServiceHost.Description.Behaviors.Find<ServiceMetadataBehavior>() ?? new ServiceMetadataBehavior();
                metadataSettings.HttpGetEnabled = false;
                if (!ServiceHost.Description.Behaviors.Contains(typeof(ServiceMetadataBehavior)))
                {
                    ServiceHost.Description.Behaviors.Add(metadataSettings);
                }

                ServiceHost.Description.Behaviors.Add(EndpointSettings.ThrottlingBehavior);
                ServiceHost.AddServiceEndpoint(typeof(ILicenseManager), EndpointSettings.ServiceBinding,EndpointSettings.ClientEndPointAddress);
                foreach (ServiceEndpoint endpoint in ServiceHost.Description.Endpoints)
                {
                    endpoint.Behaviors.Add(new ServiceEndPointBehavior());
                }

                ////Start the service
                ServiceHost.Faulted += OnHostFaulted;
                ServiceHost.Open();
                RegisterChannelListenersForFault(ServiceHost);

                logWriter.Info("StartServiceEndPoint", "License Service started", null);
                logWriter.MethodLog("StartServiceEndPoint", false);
            }
            catch (Exception ex)
            {
                if (ServiceHost != null)
                {
                    ServiceHost.Abort();
                }

                logWriter.Fatal("StartServiceEndPoint", "Error- {0}, Servicehost Closed.", ex.Message);
            }
        }

        /// <summary>
        /// Register the method to be invoked once the
        /// channel listener is faulted.
        /// </summary>
        /// <param name="host">The host.</param>
        private void RegisterChannelListenersForFault(ServiceHost host)
        {
            foreach (ChannelDispatcherBase dispatcher in host.ChannelDispatchers)
            {
                if (dispatcher.Listener != null)
                {
                    dispatcher.Listener.Faulted += OnChannelListenerFaulted;
                }
            }
        }

        /// <summary>
        /// Called when a channel listener is faulted.
        /// </summary>
        /// <param name="sender">
        /// The service in which the channel listener is faulted.
        /// </param>
        /// <param name="e">The event argument</param>
        private void OnChannelListenerFaulted(object sender, EventArgs e)
        {
            IChannelListener channelListener = sender as IChannelListener;
            try
            {
                if (!this.channelListenerFaulted)
                {
                    this.channelListenerFaulted = true;
                    if (channelListener != null)
                    {
                        channelListener.Abort();
                    }

                    ServiceHost.Abort();

                    this.StartServiceEndPoint();

                    this.channelListenerFaulted = false;
                }
            }
            catch (Exception ex)
            {
                this.channelListenerFaulted = false;
                logWriter.Warning("OnChannelListenerFaulted", "OnChannelListenerFaulted error occurred, Error: {0}", ex.Message);
            }
        }

        /// <summary>
        /// Called when host is faulted
        /// </summary>
        /// <param name="sender">The service host</param>
        /// <param name="e">sender argument</param>
        private void OnHostFaulted(object sender, EventArgs e)
        {
            if (!this.hostFaulted)
            {
                this.hostFaulted = true;
                ServiceHost.Abort();

                ServiceHost.Faulted -= OnHostFaulted;

                // Create again service host
                this.StartServiceEndPoint();

                this.hostFaulted = false;
            }
        }

    }
}
