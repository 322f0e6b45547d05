using System.Collections.Generic;
using SolreTra.Tools.Switchboard;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Requests
{
    /// <summary>
    /// Request a listing of trunks available in the device.
    /// </summary>
    public class GetAvailableTrunks : Request<IEnumerable<TrunkDescription>>
    {
        /// <summary>
        /// Will return the list of available trunks.
        /// </summary>
        public GetAvailableTrunks ()
        {
        }
    }
}
