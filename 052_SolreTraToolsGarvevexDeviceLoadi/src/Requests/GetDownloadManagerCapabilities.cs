using SolreTra.Tools.Garvevex.DeviceMessaging;
using SolreTra.Tools.Switchboard;
using System;

namespace SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers.Requests
{
    /// <summary>
    /// Represents a request to Get the capabilities of the download manager instance.
    /// </summary>
    public class GetDownloadManagerCapabilities : Request<DownloadManagerCapabilities>
    {
        /// <summary>
        /// Create a new GetDownloadManagerCapabilities request using the specified device.
        /// </summary>
        public GetDownloadManagerCapabilities(RemoteFieldDevice device)
        {
            // Throws when the device is null, so Device is never null afterwards.
            Device = device ?? throw new ArgumentNullException(nameof(device));
        }

        /// <summary>
        /// The device instance you would like to get information about.
        /// </summary>
        public RemoteFieldDevice Device { get; }
    }
}
