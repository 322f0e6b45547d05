using System.ServiceModel.Description;
using System.ServiceModel.Dispatcher;
using System.ServiceModel.Channels;

namespace Evvedor.Service.LicenseService.ServiceImplementations
{
    /// <summary>
    /// Class that inherits IEndpointBehavior.
    /// </summary>
    public class ServiceEndPointBehavior : IEndpointBehavior
    {
        /// <summary>
        /// Enables run-time extension object.
        /// </summary>
        /// <param name="endpoint">created endpoint.</param>
        /// <param name="bindingParameters">parameters.</param>
        public void AddBindingParameters(ServiceEndpoint endpoint, BindingParameterCollection bindingParameters)
        {
        }

        /// <summary>
        /// Enables run-time customization by class that implements IEndpointBehavior
        /// </summary>
        /// <param name="endpoint">created endpoint.</param>
        /// <param name="clientRuntime">client behavior.</param>
        public void ApplyClientBehavior(ServiceEndpoint endpoint, ClientRuntime clientRuntime)
        {
        }

        /// <summary>
        /// Enables run-time customization by class that implements IEndpointBehavior
        /// </summary>
        /// <param name="endpoint">created endpoint.</param>
        /// <param name="endpointDispatcher">Dispatch behavior.</param>
        public void ApplyDispatchBehavior(ServiceEndpoint endpoint, EndpointDispatcher endpointDispatcher)
        {
            endpointDispatcher.DispatchRuntime.MessageInspectors.Add(new LicenseServiceMessageInspector());
        }

        /// <summary>
        /// Implement to confirm the endpoint meets some intended criteria
        /// </summary>
        /// <param name="endpoint"></param>
        public void Validate(ServiceEndpoint endpoint)
        {
        }
    }
}
