/*
 * Client-side SOAP proxy for the RADIUS security service, offering four operations as blocking
 * calls and as Begin/End pairs that serve IAsyncRadiusSecurityService. Construction fixes the
 * endpoint: the parameterless constructor sets a local default Url, and the host/port constructor
 * chains to it and then rewrites only the host and port. Each call packs its arguments into an
 * object array for the inherited Invoke or BeginInvoke and casts the first element of the reply
 * array to the declared result type. SetRadiusConfiguration returns nothing. Disposal goes through
 * an explicit IDisposable implementation.
 */
namespace SolreTra.GarvevexIII.WebReferences {
    using System.Diagnostics;
    using System.Web.Services;
    using System.ComponentModel;
    using System;
    using System.Web.Services.Protocols;
    using SolreTra.GarvevexIII.Security;

    using SolreTra.GarvevexIII.Security.Radius;
    using SolreTra.GarvevexIII.WebServices.Interfaces;
    
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="RadiusSecurityServiceSoap", Namespace="http://solretra.com/GarvevexIII/WebServices/Radius/")]
    public class RadiusSecurityServiceProxy : GarvevexSoapHttpClientProtocol, SolreTra.GarvevexIII.WebServices.Interfaces.IAsyncRadiusSecurityService, System.IDisposable {
        
        /// <remarks/>
        public RadiusSecurityServiceProxy(string targetHostName, int targetHostPort) : this() {
            // The chained this() call has already set the default Url, so the builder starts from
            // it and keeps its scheme and path; for example, host srv1 with port 8080 changes only
            // those two parts of the default.
            System.UriBuilder builder = new System.UriBuilder(this.Url);
            builder.Host = targetHostName;
            // UriBuilder rejects ports below -1 or above 65535 with an
            // ArgumentOutOfRangeException, so a bad port fails here, during construction.
            builder.Port = targetHostPort;
            
            // Writing the rebuilt string back is what makes the new host and port take effect;
            // editing the builder alone leaves Url untouched.
            this.Url = builder.ToString();
        }
        /// <summary>
        /// Also runs first for the host/port constructor, supplying the Url that constructor then
        /// edits.
        /// </summary>
        public RadiusSecurityServiceProxy() {
            this.Url = "http://localhost/GarvevexIII/WS/Security/Radius/RadiusSecurityService.asmx";
        }
        
        /// <remarks/>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtension]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Radius/GetRadiusUsers", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Radius/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Radius/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        public string[] GetRadiusUsers() {
            // The web method takes no parameters, so an empty array is sent; the first reply
            // element is the array of user names.
            object[] results = this.Invoke("GetRadiusUsers", new object[0]);
            return ((string[])(results[0]));
        }
        
        /// <remarks/>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtension]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Radius/SetRadiusConfiguration", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Radius/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Radius/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        public void SetRadiusConfiguration(int ServerPort, bool Enabled, int ClientPort, string Server, string NASIdentifier, string SharedSecret, string AuthenticationMechanism) {
            // The seven values go out in exactly this order to match the web method's parameter
            // list; the operation is void, so no reply element is read.
            this.Invoke("SetRadiusConfiguration", new object[] {
                        ServerPort,
                        Enabled,
                        ClientPort,
                        Server,
                        NASIdentifier,
                        SharedSecret,
                        AuthenticationMechanism});
        }
        
        /// <remarks/>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtension]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Radius/GetRadiusConfiguration", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Radius/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Radius/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        public RadiusConfiguration GetRadiusConfiguration() {
            // The reply object is cast back to RadiusConfiguration; the asynchronous End method
            // uses the same cast, so both paths yield the same type.
            object[] results = this.Invoke("GetRadiusConfiguration", new object[0]);
            return ((SolreTra.GarvevexIII.Security.Radius.RadiusConfiguration)(results[0]));
        }

        /// <remarks/>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtension]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Radius/GetRadiusFeatureDetail", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Radius/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Radius/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        public System.Xml.XmlNode GetRadiusFeatureDetail() {
            // The feature detail comes back as raw XML, and the caller has to interpret it.
            object[] results = this.Invoke("GetRadiusFeatureDetail", new object[0]);
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginSetRadiusConfiguration(int ServerPort, bool Enabled, int ClientPort, string Server, string NASIdentifier, string SharedSecret, string AuthenticationMechanism, System.AsyncCallback callback, object asyncState) {
            // Same argument order as SetRadiusConfiguration; callback and asyncState are handed to
            // BeginInvoke untouched and come back through the IAsyncResult.
            return this.BeginInvoke("SetRadiusConfiguration", new object[] {
                        ServerPort,
                        Enabled,
                        ClientPort,
                        Server,
                        NASIdentifier,
                        SharedSecret,
                        AuthenticationMechanism}, callback, asyncState);
        }
        
        /// <remarks/>
        public void EndSetRadiusConfiguration(System.IAsyncResult asyncResult) {
            // Still needed for a void operation: it waits for completion and raises any error from
            // the remote call.
            this.EndInvoke(asyncResult);
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetRadiusConfiguration(System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetRadiusConfiguration", new object[0], callback, asyncState);
        }
        
        /// <remarks/>
        public RadiusConfiguration EndGetRadiusConfiguration(System.IAsyncResult asyncResult) {
            // Must receive the IAsyncResult from BeginGetRadiusConfiguration; it blocks until that
            // call has finished.
            object[] results = this.EndInvoke(asyncResult);
            return ((SolreTra.GarvevexIII.Security.Radius.RadiusConfiguration)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetRadiusUsers(System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetRadiusUsers", new object[0], callback, asyncState);
        }
        
        /// <remarks/>
        public string[] EndGetRadiusUsers(System.IAsyncResult asyncResult) {
            // The first reply slot holds the string array of user names, as in the synchronous
            // GetRadiusUsers.
            object[] results = this.EndInvoke(asyncResult);
            return ((string[])(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetRadiusFeatureDetail(System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetRadiusFeatureDetail", new object[0], callback, asyncState);
        }
        
        /// <remarks/>
        public System.Xml.XmlNode EndGetRadiusFeatureDetail(System.IAsyncResult asyncResult) {
            // Pairs with BeginGetRadiusFeatureDetail and returns the raw XML node from the first
            // reply slot.
            object[] results = this.EndInvoke(asyncResult);
            return ((System.Xml.XmlNode)(results[0]));
        }

        // Dispose of managed and unmanaged resources by derived class.
        void System.IDisposable.Dispose() {
            // Passing true disposes managed state through the base class. Because this class
            // re-declares IDisposable, calls made through an IDisposable reference, such as a
            // using block, land here.
            base.Dispose(true);
        }
    }
}
