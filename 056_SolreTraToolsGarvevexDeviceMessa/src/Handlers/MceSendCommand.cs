/*
 * Handles a SendCommand request in three steps. CommandMarshaller builds a document from the
 * request, the adapter sends it for the object named by Request.Reference, and the marshaller
 * parses the reply into a list of data type values.
 */
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;
using SolreTra.Tools.Garvevex.DataTypes;
using SolreTra.Tools.Garvevex.DeviceMessaging.Requests;
using SolreTra.Tools.Garvevex.DeviceMessaging.Xml;
using SolreTra.Tools.Switchboard;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Mce.Handlers
{
    public class MceSendCommand : RequestHandler<GarvevexCommandEngineAdapter, SendCommand, IList<IDataTypeValue>>
    {
        protected override async Task<IList<IDataTypeValue>> Work(CancellationToken cancellationToken)
        {
            var requestDocument = CommandMarshaller.Build(Request);
            // The request's RequestLogLevel and ResponseLogLevel go to the adapter unchanged, with
            // null for the final argument.
            var responseDocument = await Adapter.MceSendCommand(Request.Reference, requestDocument, cancellationToken, Request.RequestLogLevel, Request.ResponseLogLevel, null).ConfigureAwait(false);

            return CommandMarshaller.ParseResponse(responseDocument, Request);
        }
    }
}
