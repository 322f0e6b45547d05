/*
 * Asks the device's supervisor, or the service device when the device has none, which Download
 * Manager background modes its trunk supports. Sends one internal command carrying the trunk
 * number and lets error code 410 through instead of raising it. The reply is read as an object
 * reference, a bit string of flags and optional device limits. If the reply is empty, it returns
 * capabilities that hold only the command path.
 */
using System;
using System.Threading;
using System.Threading.Tasks;
using SolreTra.Tools.Garvevex.DataTypes;
using SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers.Requests;
using SolreTra.Tools.Garvevex.DeviceMessaging;
using SolreTra.Tools.Garvevex.DeviceMessaging.Requests;
using SolreTra.Tools.Switchboard;
using Microsoft.Extensions.Logging;

namespace SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers.Handlers {
    /// <summary>
    /// Handler to get DownloadManager capabilities for a supplied BACnet Device
    /// </summary>
    public class HandleGetDownloadManagerCapabilities : RequestHandler<Adapter, GetDownloadManagerCapabilities, DownloadManagerCapabilities> {

        /// <inheritdoc />
        protected override async Task<DownloadManagerCapabilities> Work(CancellationToken cancellationToken) {
            // The service device is fetched from the bus only when the device has no supervisor
            // object.
            var supervisor = Request.Device.Supervisor?.DeviceObject ?? await Bus.Submit(new GetServiceDevice());

            var path = supervisor;

            var doc = SendCommand.InternalCommand(path, 201U, new IDataTypeValue[] { new UnsignedShort((ushort)Request.Device.TrunkNumber) });
            // Every code other than 410 still goes to the default handler.
            doc.ErrorHandler = (code, command) => {
                // If this is the error that means the device's don't actually qualify for anything, then just let it go
                if (code == 410U) return;
                SendCommand.DefaultErrorHandler(code, command);
            };

            var results = await Bus.Submit(doc);
            // A nonempty reply must hold at least two elements. A missing element, or a second
            // element that is not a BitString (so refs is null), throws inside the try and becomes
            // an UnexpectedDataException.
            if (results.Count > 0) {
                try {
                    var refs = results[1] as BitString;

                    // The first element is parsed from its string form into the Download Manager's
                    // object reference.
                    var output = new DownloadManagerCapabilities(GarvevexObjectReference.Parse(results[0].ToString())) {
                        MulticastMstpBackgroundDownload = refs[0],
                        MulticastMstpSubordinateBackgroundDownload = refs[1]
                    };

                    // If the device reports more than three values, they have integer limits in it too
                    if (results.Count > 3) {
                        // With exactly three elements, both limits keep their defaults.
                        output.MulticastMstpManagerBackgroundDeviceLimit = results[2].ChangeType<int>();
                        output.MulticastMstpSubordinateBackgroundDeviceLimit = results[3].ChangeType<int>();
                    }

                    return output;
                }
                catch (Exception err) {
                    throw new UnexpectedDataException(results, err);
                }
            }

            Log.LogDebug("Could not determine Download Manager capabilities directly, it's probably an older device");
            // The fallback keeps the command path as the reference and leaves every flag and limit
            // at its default.
            return new DownloadManagerCapabilities(path);
        }
    }
}
