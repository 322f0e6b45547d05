using System;
using System.Xml;
using SolreTra.GarvevexIII.WebReferences;

namespace SolreTra.GarvevexIII.Security
{
    /// <summary>
    /// This is a security wrapper class for integration services.
    /// Essentially this class inherits from SecureWebServiceProtocol and encapsulates
    /// a web reference to an integration instance.
    /// SecureWebServiceProtocol appends the Garvevex SoapHeader46 
    /// which is necessary for a secure web services call. 
    /// </summary>
    public class SecureIntegrationProxy : SecureWebServiceProtocol
    {
        /// <summary>
        /// Typed view of proxyClass, set once in the hostname constructor that the default
        /// constructor chains into.
        /// </summary>
        private IntegrationProxy integration;

        /// <summary>
        /// Default constructor
        /// This constructor defaults all arguments to the default values implied in the STL file of the
        /// web service
        /// </summary>
        public SecureIntegrationProxy()
            : this(String.Empty)
        { }

        /// <summary>
        /// Constructor
        /// Garvevex SoapHeader46 is added with the user's security information when connecting to different host
        /// </summary>
        /// <param name="hostName">host name of the web server a user is trying to connect to</param>
        public SecureIntegrationProxy(string hostName)
            : base(new IntegrationProxy())
        {
            // The host is stored through the base class. An empty string comes from the default
            // constructor.
            this.Hostname = hostName;
            this.integration = (IntegrationProxy)proxyClass;
        }

        /// <summary>
        /// Instantiates the network call to the remote system to invoke the webmethod that
        /// is named GetUnmappedControllers on the other machine.
        /// </summary>
        /// <param name="reference">Garvevex universal reference</param>
        /// <returns></returns>
        public XmlNode GetUnmappedControllers(string reference)
        {
            // Every method here attaches the header immediately before forwarding. A call made
            // straight on integration would go out without it.
            AddSoapHeader();

            return integration.GetUnmappedControllers(reference);
        }

        /// <summary>
        /// Instantiates the network call to the remote system to invoke the webmethod that
        /// is named PassThruGetControllers on the other machine.
        /// </summary>
        /// <param name="reference">Garvevex universal reference</param>
        /// <returns></returns>
        public XmlNode PassThruGetControllers(string reference)
        {
            AddSoapHeader();

            return integration.PassThruGetControllers(reference);
        }

		/// <summary>
        /// Secure replacement for IntegrationProxy::GetUnmappedPoints
		/// </summary>
		/// <param name="referenceTrunk">Base reference of the trunk device</param>
		/// <param name="referenceController">Base reference of the controller device</param>
		/// <param name="classId">Class ID of the points being discovered</param>
		/// <returns>XML node containing XML representing points under the given controller</returns>
        public XmlNode GetUnmappedPoints(string referenceTrunk, string referenceController, string classId)
        {
			// classId is forwarded as text with no check here.
			AddSoapHeader();

			return integration.GetUnmappedPoints(referenceTrunk, referenceController, classId);
        }

        /// <summary>
        /// Retrieves engineering services discovery status 
        /// </summary>
        /// <param name="reference">Reference of the trunk (BACnet or Lon)</param>
        /// <param name="option">Indicator for type of action to take
        ///                         1  (REQUEST_DISCOVERY) = initiate network scan
        ///                         2  (KEEP_PROGRESS) = keep checking progress)
        /// </param>
        /// <param name="includeNodes">Include nodes in xml comment</param>
        /// <param name="engParm1">Only used for BACnet - Destination Network Number</param>
        /// <param name="engParm2">Only used for Lon - Lon Exchange Timeout</param>
        /// <param name="engParm3">For lon, this is the "TranslatorPath\NetworkInteface" as found in the Xenta 280 registry</param>
        /// <returns>Xml Node describing the discovery status</returns>
        public XmlNode GetDiscoveryStatus(string reference, int option, bool includeNodes, int engParm1, int engParm2, string engParm3)
        {
            // option is not range-checked. Values other than the documented 1 and 2 reach the
            // service as given.
            this.AddSoapHeader();

            // All three eng parameters are sent whatever the trunk type. The parameter notes say
            // which one each trunk kind uses.
            return this.integration.GetDiscoveryStatus(reference, option, includeNodes, engParm1, engParm2, engParm3);
        }

        /// <summary>
        /// Engineering services for Mass Controller Download
        /// </summary>
        /// <param name="reference">Trunk (BACnetTrunk or LONTrunk) of devices</param>
        /// <param name="engParm1">Only used for BACnet - Destination Network Number</param>
        /// <param name="engParm2">Only used for Lon - Lon Exchange Timeout</param>
        /// <param name="engParm3">For lon, this is the "TranslatorPath\NetworkInteface" as found in the Xenta 280 registry</param>
        /// <param name="data">The List of controllers and their target addresses</param>
        /// <returns>Xml Node describing the status of writes</returns>
        public XmlNode WriteEngPropertyMultiple(string reference, int engParm1, int engParm2, string engParm3, XmlNode data)
        {
            this.AddSoapHeader();

            // data is forwarded as received, and the returned node reports the write status.
            return this.integration.WriteEngPropertyMultiple(reference, engParm1, engParm2, engParm3, data);
        }
    }
}
