/*
 * Answers a GetHostDevice request with one GetNavView call on the Hardware view, using an empty
 * reference and depth 0. It returns the supervisor parsed from the reference of the first node
 * element found anywhere in the response.
 */
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Xml.Linq;
using MDM = SolreTra.Tools.Garvevex.DeviceMessaging;
using Garvevex.Components.Soap.Components;
using Garvevex.Components.Soap.Constants;
using Garvevex.Components.Soap.Containers;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Soap.Handlers
{
    /// <summary>
    /// Handles <see cref="GetHostDevice"/> requests by issuing a GetNavView request and returning the supervisor of the first node in the response.
    /// </summary>
    public class SoapGetHostDevice : Switchboard.RequestHandler<GarvevexSoapAdapter, MDM.Requests.GetHostDevice, AbstractDevice>
    {
        /// <summary>
        /// The SOAP action is the MonitoringAndCommanding namespace plus "/GetNavView".
        /// </summary>
        readonly IEnumerable<RequestHeader> _requestHeaders = new[] { new RequestHeader(SoapNames.ActionRequestHeader,
                $"{DeviceMessaging.Xml.GarvevexNamespaces.MonitoringAndCommanding}/{Name}") };
        const string Name = "GetNavView";

        protected async override Task<AbstractDevice> Work(CancellationToken cancellationToken)
        {
            // The reference element is left empty to query the top of the view, with
            // recursiveDepth 0 rather than the 1 used when listing trunks.
            var request = new XElement(Xml.GarvevexNamespaces.MonitoringAndCommanding + Name,
                    new XElement(Xml.GarvevexNamespaces.MonitoringAndCommanding + "reference"),
                    new XElement(Xml.GarvevexNamespaces.MonitoringAndCommanding + "viewType", "Hardware"), // Physical - Networks, Hardware - Integration Points/Extensions, Applications - Drawings/Point Graphics, SystemConfiguration - Scheduler etc, Files - Search Files
                    new XElement(Xml.GarvevexNamespaces.MonitoringAndCommanding + "viewId", "52"),
                    new XElement(Xml.GarvevexNamespaces.MonitoringAndCommanding + "recursiveDepth", "0"),
                    new XElement(Xml.GarvevexNamespaces.MonitoringAndCommanding + "includeExtensions", "false"),
                    new XElement(Xml.GarvevexNamespaces.MonitoringAndCommanding + "classId", "-1"),
                    new XElement(Xml.GarvevexNamespaces.MonitoringAndCommanding + "classVersion"));

            var envelope = SoapEnvelope.Create(Adapter.GetSoapHeader(Xml.GarvevexNamespaces.MonitoringAndCommanding, request), new SoapBody(new[] { request }), null, null);
            // Send failures happen before the try and reach the caller unwrapped.
            var result = await Adapter.Send(GarvevexSoapAdapter.MonitoringAndCommandingWebServiceUrl, envelope, _requestHeaders, cancellationToken).ConfigureAwait(false);

            // FirstOrDefault gives null when no node is present. The NullReferenceException that
            // follows is caught below, together with a missing reference attribute or an
            // unparsable reference.
            var node = result.Descendants().FirstOrDefault(x => x.Name.LocalName == "node");
            try
            {
                return GarvevexObjectReference.Parse(node.Attribute("reference").Value).Supervisor;
            }
            catch (System.Exception ex)
            {

                // The whole response document goes into the exception so the unexpected data can
                // be inspected.
                throw new UnexpectedDataException(result, ex);
            }
        }


    }
}
