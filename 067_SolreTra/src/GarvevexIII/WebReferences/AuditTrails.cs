/*
 * Calls the audit trail web service over SOAP, with one method for each remote operation. Each
 * method packs its arguments, in parameter order, into an object array for the inherited Invoke.
 * Invoke builds a document/literal wrapped request and returns the decoded reply as an object
 * array. Every operation carries only the inherited LoginResult member as a SOAP header.
 * ForwardAudits returns nothing, and every other method casts results[0] to XmlNode, so callers
 * parse the raw XML of each reply themselves.
 */
using System.Xml;

namespace SolreTra.GarvevexIII.WebReferences
{
    /// <summary>
    /// SOAP client of the audit trail service, with the methods that its Secure wrapper calls.
    /// </summary>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name = "AuditTrailsSoap", Namespace = "http://solretra.com/GarvevexIII/WebServices")]
    public class AuditTrails : GarvevexSoapHttpClientProtocol
    {

        /// <summary>
        /// Sets only the default endpoint on the local machine. Invoke reads Url at call time, so a
        /// caller can point the client elsewhere after construction.
        /// </summary>
        public AuditTrails()
        {
            this.Url = "http://localhost/GarvevexIII/WS/AuditTrails/AuditTrails.asmx";
        }

        /// <summary>
        /// Sends reference, the auditList node and text, in that order. The auditList node is
        /// written into the request as XML, and the reply is returned as XML too.
        /// </summary>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/AddAnnotation", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public XmlNode AddAnnotation(string reference, XmlNode auditList, string text)
        {
            // Index 0 holds the reply. A SOAP fault is thrown by Invoke before the cast runs.
            object[] results = this.Invoke("AddAnnotation", new object[] { reference, auditList, text });
            return (XmlNode)results[0];
        }

        /// <summary>
        /// Even this check returns an XmlNode rather than a bool, so the answer has to be read from
        /// the XML.
        /// </summary>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/AnnotationsSupported", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public XmlNode AnnotationsSupported(string reference)
        {
            object[] results = this.Invoke("AnnotationsSupported", new object[] { reference });
            return (XmlNode)results[0];
        }

        /// <summary>
        /// reference is sent first and user second. The reply comes back as an XmlNode like the
        /// other operations.
        /// </summary>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/ClearAudits", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public XmlNode ClearAudits(string reference, string user)
        {
            object[] results = this.Invoke("ClearAudits", new object[] { reference, user });
            return (XmlNode)results[0];
        }

        /// <summary>
        /// Takes the same two inputs as GetAudits, reference and an auditList node, and returns
        /// XML.
        /// </summary>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/DiscardAuditMsg", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public XmlNode DiscardAuditMsg(string reference, System.Xml.XmlNode auditList)
        {
            object[] results = this.Invoke("DiscardAuditMsg", new object[] { reference, auditList });
            return (XmlNode)results[0];
        }

        /// <summary>
        /// Although declared void, the call still blocks until the reply arrives and still throws
        /// on a SOAP fault. Only the result array is discarded.
        /// </summary>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/ForwardAudits", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void ForwardAudits(string reference, string user)
        {
            object[] results = this.Invoke("ForwardAudits", new object[] { reference, user });
        }

        /// <summary>
        /// The dates, index, users and class list are all strings, so their formats are set by the
        /// service and not checked here. The six arguments must stay in this order because Invoke
        /// maps them by position. For example, GetAllAudits(r, s, e, i, u, c) builds {r, s, e, i,
        /// u, c}.
        /// </summary>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/GetAllAudits", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public XmlNode GetAllAudits(string reference, string startDate, string endDate, string index, string users, string classEnum)
        {
            object[] results = this.Invoke("GetAllAudits", new object[] { reference, startDate, endDate, index, users, classEnum });
            return (XmlNode)results[0];
        }

        /// <summary>
        /// Works like GetAllAudits with discardedState added as the seventh element, at index 6.
        /// Each argument keeps the position it has in GetAllAudits.
        /// </summary>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/GetAllAuditsWithDiscardState", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public XmlNode GetAllAuditsWithDiscardState(string reference, string startDate, string endDate, string index, string users, string classEnum, string discardedState)
        {
            object[] results = this.Invoke("GetAllAuditsWithDiscardState", new object[] { reference, startDate, endDate, index, users, classEnum, discardedState });
            return (XmlNode)results[0];
        }

        /// <summary>
        /// Sends reference and an auditList node and returns the reply XML. The arguments match
        /// GetAudits, but the operation name differs.
        /// </summary>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/GetAnnotations", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public XmlNode GetAnnotations(string reference, XmlNode auditList)
        {
            object[] results = this.Invoke("GetAnnotations", new object[] { reference, auditList });
            return (XmlNode)results[0];
        }

        /// <summary>
        /// reference comes first and the auditList node second. Swapping them in the array would
        /// send each value under the other element's name.
        /// </summary>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/GetAudits", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public XmlNode GetAudits(string reference, XmlNode auditList)
        {
            object[] results = this.Invoke("GetAudits", new object[] { reference, auditList });
            return (XmlNode)results[0];
        }

        /// <summary>
        /// requestingUser and filterUser are separate parameters, in the second and fifth
        /// positions. Keeping that order is what keeps each value under the element of its own
        /// name.
        /// </summary>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/GetFilteredAuditList", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public XmlNode GetFilteredAuditList(string reference, string requestingUser, string startDateTime, string endDateTime, string filterUser, string classIDList)
        {
            object[] results = this.Invoke("GetFilteredAuditList", new object[] { reference, requestingUser, startDateTime, endDateTime, filterUser, classIDList });
            return (XmlNode)results[0];
        }

        /// <summary>
        /// Sends reference and the auditList node as XML and returns the reply node. Like the other
        /// operations here, it uses only the LoginResult header.
        /// </summary>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/UpdateAuditList", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public XmlNode UpdateAuditList(string reference, XmlNode auditList)
        {
            object[] results = this.Invoke("UpdateAuditList", new object[] { reference, auditList });
            return (XmlNode)results[0];
        }
    }
}
