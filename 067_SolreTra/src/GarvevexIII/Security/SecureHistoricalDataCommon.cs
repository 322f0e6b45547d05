using System;
using System.Xml;
using SolreTra.Garvevex.WebServices.Interfaces;
using SolreTra.GarvevexIII.CoreXmlDatatypes;
using SolreTra.GarvevexIII.WebServices.Interfaces;
using SolreTra.GarvevexIII.WebReferences;

namespace SolreTra.GarvevexIII.Security
{
    /// <summary>
    /// This class is the secure version of the HistoricalDataCommon class
    /// </summary>
    public sealed class SecureHistoricalDataCommon : SecureWebServiceProtocol, IAsyncHistoricalData
    {
        /// <summary>
        /// Typed view of proxyClass, assigned in both constructors.
        /// </summary>
        private readonly Common common;

        /// <summary>
        /// Default constructor
        /// </summary>
        public SecureHistoricalDataCommon()
            : base(new Common())
        {
            this.common = (Common)proxyClass;
        }

        /// <summary>
        /// Overloaded constructor sets up HistoricalDataCommon object
        /// </summary>
        public SecureHistoricalDataCommon(string hostName)
            : base(new Common())
        {
            // Only this constructor sets a host. The default one leaves Hostname as the base class
            // has it.
            this.Hostname = hostName;
            this.common = (Common)proxyClass;
        }

        /// <summary>
        /// Call the method to add the soap header and get the querysupport call
        /// </summary>
        /// <param name="reference">Item to retrieve the trend list</param>
        public navView GetTrendList(string reference)
        {
            this.AddSoapHeader();

            // The reply node is turned into text with OuterXml and then deserialized into navView.
            var navView =
            (navView)UtilityFunctions.Deserialize(common.GetTrendList(reference).OuterXml, typeof(navView));

            return navView;
        }

        /// <summary>
        /// Call the method to add the soap header and get the immediate and real-time querysupport call
        /// </summary>
        /// <param name="reference">The reference id for the trend being sampled</param>
        /// <param name="request">XmlNode that contains the request parameters for the sample</param>
        public XmlNode GetTrendSamples(string reference, XmlNode request)
        {
            this.AddSoapHeader();

            // The raw reply is returned unparsed. The request node must already have the shape
            // BuildXmlNodeRequest produces.
            return common.GetTrendSamples(reference, request);
        }

        /// <summary>
        /// Call the method to add the Soap Header and calls the BeginGetTrendSamples call
        /// on the web reference. This is an asynchronous version of get trend samples timespan
        /// </summary>
        /// <param name="reference">Common URI of a trended point</param>
        /// <param name="startTime">Local start time</param>
        /// <param name="endTime">Local end time</param>
        /// <param name="userCallback">AsyncCallback method to notify the user when the request is done</param>
        /// <param name="userState">State holder for the caller</param>
        /// <returns></returns>
        public IAsyncResult BeginGetTrendSamples(string reference, DateTime startTime, DateTime endTime,
                                                          AsyncCallback userCallback, object userState)
        {
            // The header is added before the request is built, because Begin is the call that
            // sends it.
            this.AddSoapHeader();

            // The trigger element takes the reference and its parent, with "NONE" and 0 as fixed
            // arguments.
            var triggerElement = new trendElement(reference,
                                                  FullyQualifiedReference.GetParent(reference), "NONE", 0);

            // The three flags are fixed. Callers of this overload choose only the time range.
            var requestInfo = new request_info(startTime, endTime,
                                                true, false, true, triggerElement);

            var requestXmlNode = BuildXmlNodeRequest(requestInfo);

            return common.BeginGetTrendSamples(reference, requestXmlNode, userCallback, userState);

        }

        /// <summary>
        /// Completes the asynchronous trend samples request and deserializes the returned samples
        /// </summary>
        /// <param name="userContext">The async result returned by BeginGetTrendSamples</param>
        public samples EndGetTrendSamples(IAsyncResult userContext)
        {
            // No header is added here; the request went out with BeginGetTrendSamples.
            XmlNode node = this.common.EndGetTrendSamples(userContext);
            
            // A null reply returns null rather than throwing. A plain string replace swaps every
            // occurrence of the HistoricalData namespace for the Core namespace before
            // deserializing into samples.
            return node == null ? null : (samples)UtilityFunctions.Deserialize(
                node.OuterXml.Replace("http://solretra.com/GarvevexIII/WebServices/HistoricalData",
                                      "http://solretra.com/GarvevexIII/2002/3/Core"),
                typeof(samples));
        }

        /// <summary>
        /// Convert the request info to XmlNode which is an acceptable parameter
        /// for GetTrendSamples. The XmlNode cannot accept a namespace/prefix attribute
        /// and so the request_info structure is serialized and the namespace/prefix attributes
        /// are removed. This XML is then encapsulated within the XmlNode classto make it acceptable
        /// to the webservice
        /// </summary>
        /// <param name="requestInfo">Parameters for the request</param>
        /// <returns></returns>
        private XmlNode BuildXmlNodeRequest(request_info requestInfo)
        {
            var xml = UtilityFunctions.SerializeToString(requestInfo, requestInfo.GetType());

            // create the xml package to contain the request object
            int iStart = xml.IndexOf('>');
            // iStart is the first '>' and iEnd the last '<', which strips the outer element. For
            // example, with "<a x="1"><b/></a>", iStart is 8 and iEnd is 13, so Substring(9, 4)
            // gives "<b/>".
            int iEnd = xml.LastIndexOf('<');

            // The text needs a '<' after its first '>'. Otherwise the length is negative and
            // Substring throws ArgumentOutOfRangeException.
            return XmlCarrierNode.CreateCarrierNode("<request><parameters>" + xml.Substring(iStart + 1, iEnd - (iStart + 1)) + "</parameters></request>");
        }

    }
}
