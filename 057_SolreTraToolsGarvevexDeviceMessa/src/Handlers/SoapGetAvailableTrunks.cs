/*
 * Answers a GetAvailableTrunks request by walking the server's Hardware navigation view over SOAP.
 * Work first fetches the top level with an empty reference and picks out the device and server
 * nodes. For each of those, it looks for integration nodes either in that top-level response or in
 * a second GetNavView call on the device's own reference. Each candidate is then confirmed by
 * submitting a ReadPropertyMultiple for its trunk number through the bus. Only candidates that
 * return a number become TrunkDescriptions.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Xml.Linq;
using MDM = SolreTra.Tools.Garvevex.DeviceMessaging;
using Garvevex.Components.Soap;
using Garvevex.Components.Soap.Components;
using Garvevex.Components.Soap.Constants;
using Garvevex.Components.Soap.Containers;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Soap.Handlers
{
    /// <summary>
    /// Handles <see cref="GetAvailableTrunks"/> requests by issuing a Soap GetNavViewRequest and aggregating a list of <see cref="TrunkDescription"/>s.
    /// </summary>
    public class SoapGetAvailableTrunks : Switchboard.RequestHandler<GarvevexSoapAdapter, MDM.Requests.GetAvailableTrunks, IEnumerable<TrunkDescription>>
    {
        /// <summary>
        /// Built once per handler. The SOAP action is the MonitoringAndCommanding namespace
        /// followed by "/GetNavView", the operation every GetSupervisorList call sends.
        /// </summary>
        readonly IEnumerable<RequestHeader> _requestHeaders = new[] { new RequestHeader(SoapNames.ActionRequestHeader,
                $"{DeviceMessaging.Xml.GarvevexNamespaces.MonitoringAndCommanding}/{Name}") };
        const string Name = "GetNavView";
        const string NavViewAllId = "52";

        /// <summary>
        /// Attribute read from each integration node. A node is kept as a trunk only when this
        /// attribute comes back as a ushort.
        /// </summary>
        const uint ClassAttr_TRUNK_NUMBER_ATTR = 549;

        protected async override Task<IEnumerable<TrunkDescription>> Work(CancellationToken cancellationToken)
        {
            List<TrunkDescription> trunkDescriptions = new List<TrunkDescription>();

            // The top-level query sits outside the try, so its failures reach the caller unwrapped
            // rather than as UnexpectedDataException.
            var response = await GetSupervisorList("", cancellationToken);

            try
            {
                var deviceNodes = GetDevicesFromResponse(response);
                // Guards the top-level trunks. When the top-level response already contains
                // integration nodes, the first device processes them and the next device stops the
                // loop, so they are not added twice.
                bool topLevelTrunksRead = false;
                foreach (var deviceNode in deviceNodes)
                {
                    // Checks the top-level response for trunks; when it already holds some,
                    // they are processed once only.
                    var trunkNodes = GetTrunksFromResponse(response);
                    // No integration nodes at the top level means each device costs one extra
                    // GetNavView call with its own reference.
                    if (trunkNodes.Count()==0)
                    {
                        var reference = deviceNode.Attribute("reference").Value;
                        var trunksResponse = await GetSupervisorList(reference, cancellationToken);
                        trunkNodes = GetTrunksFromResponse(trunksResponse);
                    }
                    else if (topLevelTrunksRead)
                    {
                        break;
                    }
                    else
                    {
                        topLevelTrunksRead = true;
                    }
                    foreach (var trunk in trunkNodes)
                    {
                        var trunkRef = GarvevexObjectReference.Parse(trunk.Attribute("reference").Value);
                        // Each candidate costs one bus round trip, and the node is kept only if
                        // WrapAsType gives a value for this reference and attribute.
                        var trunkNumber = (await Bus.Submit(new MDM.Requests.ReadPropertyMultiple(trunkRef, new uint[] { ClassAttr_TRUNK_NUMBER_ATTR })))
                            .WrapAsType<ushort>(trunkRef, ClassAttr_TRUNK_NUMBER_ATTR);

                        // if we get back a trunk number, then we know its a trunk
                        if (trunkNumber.HasValue)
                        {
                            // Supervisor comes from the parsed reference, while classid and
                            // itemName are read straight from the node. A node lacking either
                            // throws and is reported as UnexpectedDataException.
                            var newTrunk = new TrunkDescription(trunkRef.Supervisor,
                                trunk.Attribute("classid").Value,
                                trunk.Attribute("itemName").Value,
                                trunkRef,
                                trunkNumber.Value);
                            trunkDescriptions.Add(newTrunk);
                        }
                    }
                }

                return trunkDescriptions.AsEnumerable();
            }
            catch (SoapException)
            {
                // SOAP faults, including those from per-device queries, pass through as they are.
                // Any other failure, such as a missing attribute or an unparsable reference, is
                // wrapped below.
                throw;
            }
            catch (Exception ex)
            {
                throw new UnexpectedDataException(ex.Message, ex);
            }

        }
        internal static IEnumerable<XElement> GetDevicesFromResponse(XDocument response)
        {
            if (response == null)
                throw new ArgumentNullException(nameof(response));

            // Matches at any depth, not only direct children. Nodes without a type attribute are
            // skipped rather than throwing.
            return response.Descendants().Where(n => n.Name.LocalName.Equals("node") && n.Attribute("type") != null &&
            (n.Attribute("type").Value.Equals("device") || n.Attribute("type").Value.Equals("server")));
        }
        internal static IEnumerable<XElement> GetTrunksFromResponse(XDocument trunksResponse)
        {
            if (trunksResponse == null)
                throw new ArgumentNullException(nameof(trunksResponse));

            // Integration nodes are only candidates; Work still confirms each one by reading its
            // trunk number.
            return trunksResponse.Descendants()
                            .Where(n => n.Name.LocalName.Equals("node"))
                            .Where(n => n.Attribute("type") != null && n.Attribute("type").Value.Equals("integration"));
        }

        async Task<XDocument> GetSupervisorList(String reference, CancellationToken cancellationToken)
        {
            // The reference is empty for the top-level query and a device's reference otherwise.
            // viewId uses NavViewAllId, and recursiveDepth is 1, unlike the 0 sent by
            // SoapGetHostDevice.
            var request = new XElement(Xml.GarvevexNamespaces.MonitoringAndCommanding + Name,
                    new XElement(Xml.GarvevexNamespaces.MonitoringAndCommanding + "reference", reference),
                    new XElement(Xml.GarvevexNamespaces.MonitoringAndCommanding + "viewType", "Hardware"), // Physical - Networks, Hardware - Integration Points/Extensions, Applications - Drawings/Point Graphics, SystemConfiguration - Scheduler etc, Files - Search Files
                    new XElement(Xml.GarvevexNamespaces.MonitoringAndCommanding + "viewId", NavViewAllId),
                    new XElement(Xml.GarvevexNamespaces.MonitoringAndCommanding + "recursiveDepth", "1"),
                    new XElement(Xml.GarvevexNamespaces.MonitoringAndCommanding + "includeExtensions", "false"),
                    new XElement(Xml.GarvevexNamespaces.MonitoringAndCommanding + "classId", "-1"),
                    new XElement(Xml.GarvevexNamespaces.MonitoringAndCommanding + "classVersion"));

            // The header carries the adapter's current context security token. A context must be
            // set on the adapter before the handler runs, or GetSoapHeader throws
            // InvalidOperationException.
            var envelope = SoapEnvelope.Create(Adapter.GetSoapHeader(Xml.GarvevexNamespaces.MonitoringAndCommanding, request), new SoapBody(new[] { request }), null, null);

            // The relative URL is resolved against the context's base web service address inside
            // the adapter.
            return await Adapter.Send(GarvevexSoapAdapter.MonitoringAndCommandingWebServiceUrl, envelope, _requestHeaders, cancellationToken).ConfigureAwait(false);
        } 
    }
}
