using SolreTra.Tools.Switchboard;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Requests
{
    /// <summary>
    /// Request the reference to the Service Device that provided the calling services access.
    /// </summary>
    public class GetServiceDevice : Request<GarvevexObjectReference>
    {
        /// <summary>
        /// Will return a reference to the service device.
        /// </summary>
        public GetServiceDevice()
        {
        }
    }
}
