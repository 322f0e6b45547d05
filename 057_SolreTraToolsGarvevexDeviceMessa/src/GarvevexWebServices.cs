using System.Xml.Linq;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Soap
{
    /// <summary>
    /// Provides SOAP-specific constants for elements like URLs and namespaces.
    /// </summary>
    public class GarvevexWebServices
    {
        /// <summary>
        /// The XML namespace for the SOAP envelop itself.
        /// </summary>
        public static readonly XNamespace SoapEnvelopeNamespace = "http://schemas.xmlsoap.org/soap/envelope/";

        /// <summary>
        /// The XML namespace associated with Login SOAP requests.
        /// </summary>
        public static readonly XNamespace LoginNamespace = "http://solretra.com/GarvevexIII/WebServices/Security/LoginService/";

        /// <summary>
        /// The SOAP Action header value for SOAP Login requests.
        /// </summary>
        public const string LoginActionPrefix = "http://solretra.com/GarvevexIII/WebServices/Security/LoginService/";

        /// <summary>
        /// The URL "path" of the login service endpoint
        /// </summary>
        public const string LoginServiceEndpoint = "Security/LoginService.asmx";
    }
}
