/*
 * Plain data for one detected adapter; NetworkDetector sets IsDhcpEnabled to 1 or 0.
 */
namespace JALBERIO.Setup.Stick.Network
{
    public class NetworkAdapterModel
    {
        public string Name { get; set; }

        public string IpAddress { get; set; }

        public string MacAddress { get; set; }

        public int IsDhcpEnabled { get; set; }
    }
}
