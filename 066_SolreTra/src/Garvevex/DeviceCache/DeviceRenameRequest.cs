/*
 * A plain, settable holder for the host names and MAC address involved in a device rename.
 */
namespace SolreTra.Garvevex.DeviceCache
{
    public class DeviceRenameRequest
    {
        public string HostName { get; set; }

        public string OldHostName { get; set; }

        public string MacAddress { get; set; }

        public string SiteDirectorHostName { get; set; }
    }
}
