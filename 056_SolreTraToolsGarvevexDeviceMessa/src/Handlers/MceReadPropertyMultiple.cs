/*
 * Handles a ReadPropertyMultiple request by building a request document from it, sending that
 * through the adapter's MceReadAttributes call, and parsing the reply into an ObjectDataContainer.
 */
using System.Threading;
using System.Threading.Tasks;
using SolreTra.Tools.Garvevex.DeviceMessaging.Requests;
using SolreTra.Tools.Garvevex.DeviceMessaging.Xml;
using SolreTra.Tools.Switchboard;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Mce.Handlers
{
    public class MceReadPropertyMultiple : RequestHandler<GarvevexCommandEngineAdapter, ReadPropertyMultiple, ObjectDataContainer>
    {
        protected override async Task<ObjectDataContainer> Work(CancellationToken cancellationToken)
        {
            var requestDocument = ReadPropertyMarshaller.Build(Request);
            // ConfigureAwait(false) lets the parse continue on any thread rather than the caller's
            // context.
            var responseDocument = await Adapter.MceReadAttributes(requestDocument, cancellationToken).ConfigureAwait(false);


            // The parser takes the original request along with the reply.
            return ReadPropertyMarshaller.ParseResponse(responseDocument, Request);
        }
    }
}
