/*
 * Holds a manual-proxy flag plus host and port, both as strings.
 */
namespace Evvedor.Service.Constants.Model
{
    public class ProxySettingDetails
    {
        public bool IsManual { get; set; }
        public string? ProxyHostUrl { get; set; }
        public string? ProxyPortNo { get; set; }
    }
}
