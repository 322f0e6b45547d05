/*
 * Sends a ReadPropertyMultiple request over SOAP and turns the reply into an ObjectDataContainer.
 * Work checks the first property reference and wraps the marshalled read request in a
 * MonitoringAndCommanding element. It places that element in an envelope whose header the adapter
 * builds from the same element, and posts it with the action header. It then hands the first items
 * element of the reply to ReadPropertyMarshaller to parse.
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
    /// SOAP wire implementation for ReadPropertyMultiple
    /// </summary>
    public class SoapReadPropertyMultiple : RequestHandler<GarvevexSoapAdapter, ReadPropertyMultiple, ObjectDataContainer>
    {
        /// <summary>
        /// Used for both the body element name and the action header, so the two always name the
        /// same operation.
        /// </summary>
        private const string Name = nameof(ReadPropertyMultiple);

        /// <inheritdoc />
        protected override async Task<ObjectDataContainer> Work(CancellationToken cancellationToken)
        {
            // Only the first property's key is checked, and it supplies the device reference for
            // the whole request; First throws if Properties is empty.
            var reference = Request.Properties.First().Key;
            if (reference is RemoteFieldObjectReference r && r.Device.Supervisor == null)
            {
                throw new System.ArgumentException($"A Garvevex supervisor device prefix is required on requests through SOAP");
            }

            var element =
                new XElement(GarvevexNamespaces.MonitoringAndCommanding + Name,
                    new XElement(GarvevexNamespaces.MonitoringAndCommanding + "reference", reference.DeviceReference),
                    new XElement(GarvevexNamespaces.MonitoringAndCommanding + "readRequest", ReadPropertyMarshaller.Build(Request))
                );

            var body = new SoapBody(new [] {element});
            var envelope = SoapEnvelope.Create(Adapter.GetSoapHeader(GarvevexNamespaces.MonitoringAndCommanding, element), body);
            var xml = await Adapter.Send("Item/MonitoringAndCommanding.asmx", envelope, _requestHeaders, cancellationToken).ConfigureAwait(false);

            // Matching uses the local name only, so the namespace of the reply does not matter;
            // the first such element in document order wins.
            var items = xml.Descendants().FirstOrDefault(x => x.Name.LocalName == "items");
            if (items == null)
            {
                throw new UnexpectedDataException(xml, "response element did not have any items");
            }

            return ReadPropertyMarshaller.ParseResponse(items, Request);
        }

        private readonly IEnumerable<RequestHeader> _requestHeaders = new[]
        {
            new RequestHeader(SoapNames.ActionRequestHeader, $"{GarvevexNamespaces.MonitoringAndCommanding}/{Name}"),
        };
    }
}
