using SolreTra.Tools.Switchboard;

namespace SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers
{
    /// <summary>
    /// Allows for registration of DownloadManager with Switchboard
    /// </summary>
    public static class BusExtensions
    {
        /// <summary>
        /// Register this library to be used with Switchboard
        /// </summary>
        public static void RegisterDownloadManagerTransfers(this Bus bus)
        {
            // Registration is by assembly, so every bus-handled type in this library is picked up
            // at once; types moved to another assembly would silently drop out.
            bus.RegisterAssembly(typeof(BusExtensions).Assembly);
        }
    }

}
