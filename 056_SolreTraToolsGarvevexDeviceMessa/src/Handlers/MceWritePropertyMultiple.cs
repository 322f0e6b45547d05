/*
 * Handles a WritePropertyMultiple request by building a document, sending it through the adapter's
 * MceWriteAttributes call, and parsing the reply.
 */
using System.Threading;
using System.Threading.Tasks;
using SolreTra.Tools.Garvevex.DeviceMessaging.Requests;
using SolreTra.Tools.Garvevex.DeviceMessaging.Xml;
using SolreTra.Tools.Switchboard;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Mce.Handlers
{
    public class MceWritePropertyMultiple : RequestHandler<GarvevexCommandEngineAdapter, WritePropertyMultiple, bool>
    {
        protected override async Task<bool> Work(CancellationToken cancellationToken)
        {
            var requestDocument = WritePropertyMarshaller.Build(Request);

            var responseDocument = await Adapter.MceWriteAttributes(requestDocument, cancellationToken).ConfigureAwait(false);

            // Any result of the parse is not used, but if it throws, Work ends before returning
            // true.
            WritePropertyMarshaller.ParseResponse(responseDocument, Request);

            // True means only that sending and parsing both finished without an exception.
            return true;
        }
    }
}
