/*
 * Exposes a session's job and its latest progress update for each remote field device, read-only.
 */
using SolreTra.Tools.Garvevex.DeviceMessaging;
using System.Collections.Generic;

namespace SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers.Handlers
{
    interface ISession
    {
        Requests.DownloadManagerJob Job { get; }

        IReadOnlyDictionary<RemoteFieldDevice, FileProgressUpdate> LastDeviceUpdates { get; }
    }
}
