using System.Collections;

namespace SolreTra.GarvevexIII
{
    /// <summary>
    /// Device management services.
    /// </summary>
    public interface IDeviceManagement
    {
        /// <summary>
        /// Gets the IP configuration of the device.
        /// </summary>
        /// <returns>IP configuration values</returns>
        Hashtable GetIPConfig();
    }
}
