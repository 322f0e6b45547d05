/*
 * Three-level multicast stance, with Conservative as the zero default.
 */
using SolreTra.Tools.Garvevex.DeviceMessaging;

namespace SolreTra.Tools.Garvevex.DeviceLoading
{
    public enum TransferPreference
    {
        NeverMulticast = -1,
        Conservative = default,
        Aggressive = 1
    }
}
