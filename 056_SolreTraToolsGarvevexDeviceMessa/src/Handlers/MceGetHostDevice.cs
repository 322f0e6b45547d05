/*
 * Answers a host-device request with the adapter's field controller, which a status check sets
 * only on a routed adapter reporting a sensor-actuator bus.
 */
using SolreTra.Tools.Garvevex.DeviceMessaging.Mce.Handlers;
using SolreTra.Tools.Garvevex.DeviceMessaging.Requests;
using SolreTra.Tools.Switchboard;
using System.Threading;
using System.Threading.Tasks;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Mce.Handlers
{
    public class MceGetHostDevice : RequestHandler<GarvevexCommandEngineAdapter, GetHostDevice, AbstractDevice>
    {
        protected override Task<AbstractDevice> Work(CancellationToken cancellationToken)
        {
            // Returns null until such a status check runs.
            return Task.FromResult((AbstractDevice)Adapter.FieldController);
        }
    }
}
