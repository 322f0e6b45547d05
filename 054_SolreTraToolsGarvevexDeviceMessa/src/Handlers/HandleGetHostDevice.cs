/*
 * Answers every GetHostDevice request with a completed task whose result is null, sending nothing
 * on the bus.
 */
using SolreTra.Tools.Garvevex.DeviceMessaging.Requests;
using SolreTra.Tools.Switchboard;
using System.Threading;
using System.Threading.Tasks;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Handlers
{
    public class HandleGetHostDevice : RequestHandler<Adapter, GetHostDevice, AbstractDevice>
    {
        protected override Task<AbstractDevice> Work(CancellationToken cancellationToken)
        {
            return Task.FromResult<AbstractDevice>(null);
        }
    }
}
