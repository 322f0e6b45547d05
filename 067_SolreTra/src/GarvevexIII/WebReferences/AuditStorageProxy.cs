/*
 * Sends audit messages to the audit storage service through one SOAP operation. The inherited
 * LoginResult member goes as the header, and the reply is read as a bool.
 */
using SolreTra.Garvevex;
using SolreTra.GarvevexIII.AuditTrails;
using SolreTra.GarvevexIII.Communication;
using SolreTra.GarvevexIII.Constants;
using SolreTra.GarvevexIII.EventManagement.EventRouting;
using SolreTra.GarvevexIII;
using System.Net.Sockets;
using System;

namespace SolreTra.GarvevexIII.WebReferences
{
    /// <summary>
    /// SOAP client of the audit storage service, with the methods that its Secure wrapper calls.
    /// </summary>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name = "AuditStorageSoap", Namespace = "http://solretra.com/GarvevexIII/WebServices")]
    public class AuditStorageProxy : GarvevexSoapHttpClientProtocol
    {

        /// <summary>
        /// Sets only the default endpoint on the local machine; a caller can replace Url
        /// afterwards.
        /// </summary>
        public AuditStorageProxy()
        {
            this.Url = "http://localhost/GarvevexIII/WS/EventRepository/AuditStorage.asmx";
        }

        [SolreTra.GarvevexIII.Security.FFIHeaderExtensionAttribute()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/StoreAudit", RequestNamespace = "http://solretra.com/GarvevexIII/WebServices", ResponseNamespace = "http://solretra.com/GarvevexIII/WebServices", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool StoreAudit(String reference, AuditMsg auditMsg)
        {
            object[] results = this.Invoke("StoreAudit", new object[] { reference, auditMsg });
            // The unboxing cast works because the serializer builds a bool from the declared
            // return type. A SOAP fault is thrown by Invoke instead of reaching this line.
            return (bool)results[0];
        }
    }
}
