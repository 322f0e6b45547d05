/*
 * Rejects every GetServiceDevice request by throwing InvalidOperationException directly from Work,
 * rather than returning a faulted task.
 */
using SolreTra.Tools.Garvevex.DataTypes;
using SolreTra.Tools.Garvevex.DeviceMessaging.Requests;
using SolreTra.Tools.Switchboard;
using System;
using System.Threading;
using System.Threading.Tasks;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Handlers
{
    public class HandleGetServiceDevice : RequestHandler<Adapter, GetServiceDevice, GarvevexObjectReference>
    {
        protected override Task<GarvevexObjectReference> Work(CancellationToken cancellationToken)
        {
            throw new InvalidOperationException("There is no service device object under this adapter.");
        }
    }
}
