/*
 * Answers a GetServiceDevice request without contacting the device. It returns the adapter's
 * static MceDeviceObject in an already completed task, so the cancellation token is never checked.
 */
using System.Threading;
using System.Threading.Tasks;
using SolreTra.Tools.Garvevex.DeviceMessaging.Requests;
using SolreTra.Tools.Switchboard;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Mce.Handlers
{
    public class MceGetServiceDevice : RequestHandler<GarvevexCommandEngineAdapter, GetServiceDevice, GarvevexObjectReference>
    {
        protected override Task<GarvevexObjectReference> Work(CancellationToken cancellationToken) =>
            Task.FromResult(GarvevexCommandEngineAdapter.MceDeviceObject);
    }
}
