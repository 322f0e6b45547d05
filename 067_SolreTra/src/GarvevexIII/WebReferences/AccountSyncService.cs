/*
 * Client proxy for a single SOAP operation. It sends an XML node to an account synchronization
 * endpoint and returns the service's boolean answer. The request runs synchronously through the
 * inherited Invoke, and the body is serialized as document/literal wrapped.
 */
using SolreTra.GarvevexIII.AuditTrails;
using SolreTra.GarvevexIII.Security;
using System.ComponentModel;
using System.Diagnostics;
using System.Web.Services;
using System.Web.Services.Protocols;
using System.Web.Services.Description;
using System.Xml.Serialization;
using System.Xml;

#pragma warning disable 1591

namespace SolreTra.GarvevexIII.WebReferences {
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="AccountSyncServiceSoap", Namespace="http://solretra.com/GarvevexIII/WebServices/Security/")]
    public class AccountSyncService : GarvevexSoapHttpClientProtocol {
        /// <summary>
        /// The address defaults to localhost, so callers that target another server must reassign
        /// Url before calling SynchronizeAccount.
        /// </summary>
        public AccountSyncService() {
            this.Url = "http://localhost/GarvevexIII/WS/Security/AccountSyncService.asmx";
        }
        
        [FFIHeaderExtension()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/SynchronizeAccount", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool SynchronizeAccount(System.Xml.XmlNode encryptedData) {
            // The string given to Invoke must match this method's name, because the SOAP action
            // and the LoginResult header are read from this method's attributes.
            object[] results = this.Invoke("SynchronizeAccount", new object[] {
                        encryptedData});
            // The wrapped return value is the first element of results.
            return ((bool)(results[0]));
        }
    }
}

#pragma warning restore 1591
