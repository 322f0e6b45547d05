using SolreTra.Tools.Switchboard;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Requests
{
    /// <summary>
    /// Request information about the device that is actually connected to.
    /// </summary>
    public class GetHostDevice : Request<AbstractDevice>
    {
        /// <summary>
        /// Will return an instance of an <see cref="AbstractDevice"/>.
        /// </summary>
        public GetHostDevice()
        {
        }
    }
}
