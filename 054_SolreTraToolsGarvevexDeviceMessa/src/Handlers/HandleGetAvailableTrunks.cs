/*
 * Answers every GetAvailableTrunks request with an empty trunk list, without contacting any
 * device.
 */
using SolreTra.Tools.Garvevex.DataTypes;
using SolreTra.Tools.Garvevex.DeviceMessaging.Requests;
using SolreTra.Tools.Switchboard;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Handlers
{
    public class HandleGetAvailableTrunks : RequestHandler<Adapter, GetAvailableTrunks, IEnumerable<TrunkDescription>>
    {
        protected override Task<IEnumerable<TrunkDescription>> Work(CancellationToken cancellationToken)
        {
            // The result is already known, so Task.FromResult returns a completed task.
            return Task.FromResult(Enumerable.Empty<TrunkDescription>());
        }
    }
}
