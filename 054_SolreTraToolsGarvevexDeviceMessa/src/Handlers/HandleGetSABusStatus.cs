/*
 * Reads one list property from the device's SA bus provisioner object and turns each entry, itself
 * a list, into a SubordinateDeviceStatus tied to the requesting device. Two read error codes, and
 * a reply without the provisioner, surface as UnsupportedByDeviceException. Conversion failures
 * become UnexpectedDataException carrying the raw properties.
 */
using SolreTra.Tools.Garvevex.DataTypes;
using SolreTra.Tools.Garvevex.DeviceMessaging.Extensions;
using SolreTra.Tools.Garvevex.DeviceMessaging.Requests;
using SolreTra.Tools.Switchboard;
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Handlers
{
    public class HandleGetSABusStatus : RequestHandler<Adapter, GetSABusStatus, IEnumerable<SubordinateDeviceStatus>>
    {
        protected override async Task<IEnumerable<SubordinateDeviceStatus>> Work(CancellationToken cancellationToken)
        {
            GarvevexReference provisioner = Request.Device.MakeSABusProvisionerReference();
            ReadPropertyMultiple read = new ReadPropertyMultiple(provisioner, 50360u);

            ObjectDataContainer result;
            try
            {
                result = await Bus.Submit(read, cancellationToken);
            }
            catch (ReadFailedException rx)
            {
                if (rx.ErrorCode == 0x1A7 || rx.ErrorCode == 0x811F)
                {
                    throw new UnsupportedByDeviceException(rx);
                }

                // Read errors with any other code reach the caller unchanged.
                throw;
            }

            if (!result.TryGetProperties(provisioner, out var properties))
            {
                // This shouldn't happen.
                throw new UnsupportedByDeviceException();
            }

            try
            {
                // An empty list yields an empty result; the first entry that fails conversion
                // aborts the whole result rather than being skipped.
                var hierarchy = Convert.ToListDataType(properties[50360u]);
                List<SubordinateDeviceStatus> statuses = new List<SubordinateDeviceStatus>(hierarchy.Count);
                foreach (var devStat in hierarchy)
                {
                    statuses.Add(new SubordinateDeviceStatus(Request.Device, Convert.ToListDataType(devStat)));
                }

                return statuses;
            }
            catch (System.Exception ex)
            {
                throw new UnexpectedDataException(properties, ex);
            }
        }
    }
}
