/*
 * Sends a WritePropertyMultiple request over SOAP and reports success as a bool. Work takes the
 * first property reference, checks its supervisor prefix, and wraps the marshalled write request
 * in a MonitoringAndCommanding element. It posts that element with the action header. The reply
 * must contain a WritePropertyMultipleResult element, which WritePropertyMarshaller then parses
 * against the request.
 */
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Xml.Linq;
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
    /// SOAP wire implementation for WritePropertyMultiple
    /// </summary>
    public class SoapWritePropertyMultiple : RequestHandler<GarvevexSoapAdapter, WritePropertyMultiple, bool>
    {
        private const string Name = nameof(WritePropertyMultiple);

        /// <inheritdoc />
        protected override async Task<bool> Work(CancellationToken cancellationToken)
        {
            // The first property's key decides the supervisor check and supplies the device
            // reference sent for all properties; an empty Properties makes First throw.
            var reference = Request.Properties.First().Key;
            if (reference is RemoteFieldObjectReference r && r.Device.Supervisor == null)
            {
                throw new System.ArgumentException($"A Garvevex supervisor device prefix is required on requests through SOAP");
            }

            var element =
                new XElement(GarvevexNamespaces.MonitoringAndCommanding + Name,
                    new XElement(GarvevexNamespaces.MonitoringAndCommanding + "reference", reference.DeviceReference),
                    new XElement(GarvevexNamespaces.MonitoringAndCommanding + "writeRequest", WritePropertyMarshaller.Build(Request))
                );

            var body = new SoapBody(new [] {element});
            var envelope = SoapEnvelope.Create(Adapter.GetSoapHeader(GarvevexNamespaces.MonitoringAndCommanding, element), body);
            var xml = await Adapter.Send("Item/MonitoringAndCommanding.asmx", envelope, _requestHeaders, cancellationToken).ConfigureAwait(false);

            // Name interpolates to WritePropertyMultipleResult, and matching is by local name,
            // taking the first match in document order.
            var result = xml.Descendants().FirstOrDefault(x => x.Name.LocalName == $"{Name}Result");
            if (result == null)
            {
                throw new UnexpectedDataException(xml, "response element did not have a result");
            }

            // Its return value is not used; true is returned whenever parsing finishes without
            // throwing, and a missing result element throws above instead of returning false.
            WritePropertyMarshaller.ParseResponse(result, Request);
            return true;
        }

        private readonly IEnumerable<RequestHeader> _requestHeaders = new[]
        {
            new RequestHeader(SoapNames.ActionRequestHeader, $"{GarvevexNamespaces.MonitoringAndCommanding}/{Name}"),
        };
    }
}
