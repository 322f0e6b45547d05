/*
 * Client proxy for an Active Directory service-account web service. It reads and saves service
 * account details as XML nodes, through plain calls or secure-connection variants, and offers
 * Begin/End pairs for the secure read and save. Every call goes through the inherited Invoke,
 * BeginInvoke or EndInvoke, and the SOAP settings come from the synchronous method named by the
 * string argument. Only the secure save also sends the signature and annotation headers, so
 * callers set SignatureHeader and AnnotationHeader before calling it or its asynchronous form. The
 * constructors fix the endpoint address and can optionally retarget its host and port.
 */
using SolreTra.GarvevexIII.AuditTrails;
using SolreTra.GarvevexIII.Security;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Web.Services;
using System.Web.Services.Protocols;
using System.Web.Services.Description;
using System.Xml.Serialization;
using System.Xml;
using SolreTra.GarvevexIII.WebServices.Interfaces;


#pragma warning disable 1591

namespace SolreTra.GarvevexIII.WebReferences {
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="ADServiceAccountsSoap", Namespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/")]
    public class AdAccountsService : GarvevexSoapHttpClientProtocol, IDisposable, IAsyncAdAccountsService {
        
        /// <summary>
        /// This field is public because the SoapHeaderAttribute on the secure save names it, and
        /// the serializer reads it when building that request. AnnotationHeader wraps the same
        /// field.
        /// </summary>
        public Annotation annotationHeader;
        
        /// <summary>
        /// This field is read as the signature header of the secure save, matched by the field name
        /// given in its SoapHeaderAttribute.
        /// </summary>
        public SolreTra.GarvevexIII.AuditTrails.Signature sigHeader;

        public Annotation AnnotationHeader
        {
            get { return annotationHeader; }
            set { annotationHeader = value; }
        }

        public SolreTra.GarvevexIII.AuditTrails.Signature SignatureHeader
        {
            get { return sigHeader; }
            set { sigHeader = value; }
        }

        public AdAccountsService(string targetHostName, int targetHostPort) : this() {
            UriBuilder uriBuilder = new UriBuilder(Url);
            uriBuilder.Host = targetHostName;
            uriBuilder.Port = targetHostPort;
            Url = uriBuilder.ToString();
        }
        public AdAccountsService() {
            this.Url = "http://localhost/GarvevexIII/WS/Security/ActiveDirectory/ADServiceAccounts.asmx";
        }
        
        [FFIHeaderExtension()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/GetADServiceAccounts", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetADServiceAccounts() {
            // No arguments are sent, and the returned XML node is the first element of the
            // response array.
            object[] results = this.Invoke("GetADServiceAccounts", new object[0]);
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        [FFIHeaderExtension()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/GetADServiceAccountsOverSecureConnection", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetADServiceAccountsOverSecureConnection() {
            object[] results = this.Invoke("GetADServiceAccountsOverSecureConnection", new object[0]);
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        [FFIHeaderExtension()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/SaveADServiceAccounts", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool SaveADServiceAccounts(System.Xml.XmlNode serviceAccountDetails) {
            object[] results = this.Invoke("SaveADServiceAccounts", new object[] {
                        serviceAccountDetails});
            return ((bool)(results[0]));
        }
        
        /// <summary>
        /// These two extra header attributes make this the only operation that carries the
        /// signature and annotation headers alongside LoginResult.
        /// </summary>
        [FFIHeaderExtension()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("sigHeader")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("annotationHeader")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/SaveADServiceAccountsOverSecureConnection", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool SaveADServiceAccountsOverSecureConnection(System.Xml.XmlNode serviceAccountDetails) {
            object[] results = this.Invoke("SaveADServiceAccountsOverSecureConnection", new object[] {
                        serviceAccountDetails});
            return ((bool)(results[0]));
        }
        /// <summary>
        /// The string names the synchronous method, whose attributes supply the SOAP action and
        /// headers. The returned IAsyncResult must be passed to the matching End method on the same
        /// instance.
        /// </summary>
        public IAsyncResult BeginGetActiveDirectoryServiceAccountsOverSecureConnection(AsyncCallback callback, object asyncState)
        {
            return this.BeginInvoke("GetADServiceAccountsOverSecureConnection", new object[0], callback, asyncState);
        }
        public XmlNode EndGetActiveDirectoryServiceAccountsOverSecureConnection(IAsyncResult asyncResult)
        {
            // EndInvoke waits for the response if it has not yet completed and rethrows any fault
            // raised by the call.
            object[] results = this.EndInvoke(asyncResult);
            return ((XmlNode)(results[0]));
        }
        public IAsyncResult BeginSaveActiveDirectoryServiceAccountsOverSecureConnection(XmlNode serviceAccountDetails,
                                                                                        AsyncCallback callback, 
                                                                                        object asyncState)
        {
            // Because SaveADServiceAccountsOverSecureConnection is named here, the asynchronous
            // save also sends sigHeader and annotationHeader, not just LoginResult.
            return this.BeginInvoke("SaveADServiceAccountsOverSecureConnection", 
                                    new object[] { serviceAccountDetails },
                                    callback,
                                    asyncState);
        }
        public bool EndSaveActiveDirectoryServiceAccountsOverSecureConnection(IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((bool)(results[0]));
        }
        /// <summary>
        /// Disposal through the IDisposable interface, as in a using block, reaches the base
        /// Dispose(true) directly.
        /// </summary>
        void IDisposable.Dispose()
        {
            base.Dispose(true);
        }
    }
}

#pragma warning restore 1591
