/*
 * Client-side SOAP proxy for the preferences web service. Each of its three operations is offered
 * as a blocking call and as a Begin/End pair for asynchronous use. Every call packs its arguments
 * into an object array for the inherited Invoke or BeginInvoke under the operation's name, then
 * casts the first element of the reply array back to an XmlNode. The constructors only pick the
 * endpoint Url; the SOAP attributes on the synchronous methods supply the action, the namespaces
 * and the LoginResult header. An End method must receive the IAsyncResult returned by its matching
 * Begin call.
 */
namespace SolreTra.GarvevexIII.WebReferences {
    using System.Diagnostics;
    using System.Web.Services;
    using System.ComponentModel;
    using System.Xml;
    
    
    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="PreferencesSoap", Namespace="http://solretra.com/GarvevexIII/WebServices/")]
    public class PreferencesProxy : GarvevexSoapHttpClientProtocol {
        
        /// <summary>
        /// Delegates with false, so the parameterless form gets the default endpoint and both
        /// constructors share one place where the Url is chosen.
        /// </summary>
        public PreferencesProxy() :
                this(false) {
        }
        public PreferencesProxy(bool isSctUrl) {
            // True and false pick two local endpoints that differ only in one path segment;
            // callers can still overwrite Url before the first call.
            this.Url = isSctUrl ? "http://localhost/GarvevexIII/Tool/Preferences.asmx" : "http://localhost/GarvevexIII/WS/Preferences.asmx";
        }

        /// <remarks/>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtension]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/GetPreferences", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        public System.Xml.XmlNode GetPreferences(int preferencesType) {
            // The array is matched to the web method's parameters by position, so its order must
            // follow the declared parameter list.
            object[] results = this.Invoke("GetPreferences", new object[] {
                        preferencesType});
            // The reply's return value sits in the first slot; a null there simply casts to a null
            // node rather than raising an error.
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetPreferences(int preferencesType, System.AsyncCallback userCallback, object userState) {
            // BeginInvoke finds the operation by the name GetPreferences, so this asynchronous
            // call reuses the action and header settings declared on the synchronous method.
            return this.BeginInvoke("GetPreferences", new object[] {
                        preferencesType}, userCallback, userState);
        }
        
        /// <summary>
        /// Blocks until the call started by BeginGetPreferences has finished, then extracts the
        /// node the same way the synchronous version does.
        /// </summary>
        public System.Xml.XmlNode EndGetPreferences(System.IAsyncResult userContext) {
            object[] results = this.EndInvoke(userContext);
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        /// <remarks/>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtension]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/GetUserPreferences", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        public System.Xml.XmlNode GetUserPreferences(string userIdList) {
            // The list goes out unchanged as a single string; this proxy does no splitting or
            // checking of it.
            object[] results = this.Invoke("GetUserPreferences", new object[] {
                        userIdList});
            return ((System.Xml.XmlNode)(results[0]));
        }

        /// <remarks/>
        public System.IAsyncResult BeginGetUserPreferences(string userIdList, System.AsyncCallback userCallback, object userState) {
            return this.BeginInvoke("GetUserPreferences", new object[] {
                        userIdList}, userCallback, userState);
        }

        public System.Xml.XmlNode EndGetUserPreferences(System.IAsyncResult userContext) {
            object[] results = this.EndInvoke(userContext);
            return ((System.Xml.XmlNode)(results[0]));
        }

        /// <remarks/>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtension]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/SetPreferences", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        public System.Xml.XmlNode SetPreferences(System.Xml.XmlNode preferencesListRequest) {
            // The whole request node is passed through as the single wrapped parameter, and the
            // reply node comes back in the first slot.
            object[] results = this.Invoke("SetPreferences", new object[] {
                        preferencesListRequest});
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginSetPreferences(System.Xml.XmlNode preferencesListRequest, System.AsyncCallback userCallback, object userState) {
            return this.BeginInvoke("SetPreferences", new object[] {
                        preferencesListRequest}, userCallback, userState);
        }
        
        /// <summary>
        /// Pairs with BeginSetPreferences; any error from the remote call surfaces here rather than
        /// in the Begin method.
        /// </summary>
        public System.Xml.XmlNode EndSetPreferences(System.IAsyncResult userContext) {
            object[] results = this.EndInvoke(userContext);
            return ((System.Xml.XmlNode)(results[0]));
        }
    }
}
