/*
 * Sends a SendCommand request over SOAP and returns the values parsed from the reply. Work checks
 * the reference for a supervisor prefix and builds a MonitoringAndCommanding element from the
 * reference and the marshalled command. It sends that element in an envelope using the request's
 * own request and response log levels. It then gives the first command element of the reply to
 * CommandMarshaller.
 */
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Xml.Linq;
using SolreTra.Tools.Garvevex.DataTypes;
using SolreTra.Tools.Garvevex.DeviceMessaging.Requests;
using SolreTra.Tools.Garvevex.DeviceMessaging.Xml;
using SolreTra.Tools.Switchboard;
using Garvevex.Components.Soap;
using Garvevex.Components.Soap.Components;
using Garvevex.Components.Soap.Constants;
using Garvevex.Components.Soap.Containers;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Soap.Handlers
{
    /// <summary>
    /// SOAP wire implementation for SendCommand 
    /// </summary>
    public class SoapSendCommand: RequestHandler<GarvevexSoapAdapter, SendCommand, IList<IDataTypeValue>>
    {
        private const string Name = nameof(SendCommand);

        /// <inheritdoc />
        protected override async Task<IList<IDataTypeValue>> Work(CancellationToken cancellationToken)
        {
            // References that are not RemoteFieldObjectReference skip this check, while remote
            // ones must name a supervisor device.
            if (Request.Reference is RemoteFieldObjectReference r && r.Device.Supervisor == null)
            {
                throw new System.ArgumentException($"A Garvevex supervisor device prefix is required on requests through SOAP");
            }

            var element =
                new XElement(GarvevexNamespaces.MonitoringAndCommanding + Name,
                    new XElement(GarvevexNamespaces.MonitoringAndCommanding + "reference", Request.Reference),
                    new XElement(GarvevexNamespaces.MonitoringAndCommanding + "commandRequest", CommandMarshaller.Build(Request))
                );

            var body = new SoapBody(new [] {element});
            var envelope = SoapEnvelope.Create(Adapter.GetSoapHeader(GarvevexNamespaces.MonitoringAndCommanding, element), body);
            var xml = await Adapter.Send("Item/MonitoringAndCommanding.asmx", envelope, _requestHeaders, cancellationToken, Request.RequestLogLevel, Request.ResponseLogLevel).ConfigureAwait(false);

            // Despite the variable name, this holds the first element whose local name is command,
            // in any namespace.
            var items = xml.Descendants().FirstOrDefault(x => x.Name.LocalName == "command");
            if (items == null)
            {
                throw new UnexpectedDataException(xml, "response element did not have a command");
            }

            return CommandMarshaller.ParseResponse(items, Request);
        }

        /// <summary>
        /// The action header value is the namespace name, a slash, and SendCommand.
        /// </summary>
        private readonly IEnumerable<RequestHeader> _requestHeaders = new[]
        {
            new RequestHeader(SoapNames.ActionRequestHeader, $"{GarvevexNamespaces.MonitoringAndCommanding}/{Name}"),
        };
    }
}
