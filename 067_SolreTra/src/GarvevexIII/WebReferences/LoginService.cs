#pragma warning disable 1591

namespace SolreTra.GarvevexIII.WebReferences {
    using System;
    using System.Diagnostics;
    using System.Web.Services;
    using System.ComponentModel;
    using System.Web.Services.Protocols;
    using System.Xml.Serialization;
    
    
    /// <summary>
    /// Generated SOAP proxy for the login web service. Its calls resolve to the Invoke and
    /// BeginInvoke of GarvevexSoapHttpClientProtocol, which hide the base versions. That means an
    /// authentication fault is retried once, after the server time has been fetched.
    /// </summary>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="LoginServiceSoap", Namespace="http://solretra.com/GarvevexIII/WebServices/Security/LoginService/")]
    public class LoginService : GarvevexSoapHttpClientProtocol, System.IDisposable, SolreTra.GarvevexIII.WebServices.Interfaces.IAsyncLoginService {
        
        /// <summary>
        /// Chains to the bool constructor with false, so a client built this way targets the WS
        /// path on localhost until Url is changed. The base constructor has already created the
        /// clock and read the time-zone setting by then.
        /// </summary>
        public LoginService()
            : this(false) {
        }

        /// <summary>
        /// Chains to the bool constructor with false first, so the host and port below are applied
        /// to the WS path, never the Tool one.
        /// </summary>
        public LoginService(string targetHostName, int targetHostPort)
            : this(false) {
            
            // Only host and port are replaced; scheme and path come from the default Url. For
            // example, host "siteA" and port 8080 give the WS login path on siteA at port 8080.
            UriBuilder EnteredUrl = new UriBuilder(this.Url);
            EnteredUrl.Host = targetHostName;
            EnteredUrl.Port = targetHostPort;
            // The time lookups of the base class read host and port back from this Url. That keeps
            // the server time fetched on an authentication retry coming from the same server as
            // the failed call.
            this.Url = EnteredUrl.ToString();
        }

        /// <summary>
        /// Picks between two fixed localhost endpoints that differ only in path.
        /// </summary>
        public LoginService(bool isSctUrl) {
            // The Tool path matters beyond this choice: when the retry logic of the base class
            // finds /Tool/ in Url, it also rewrites /WS/ to /Tool/ in the time service address.
            if (isSctUrl) {
                this.Url = "http://localhost/GarvevexIII/Tool/Security/LoginService.asmx";
            } else {
                this.Url = "http://localhost/GarvevexIII/WS/Security/LoginService.asmx";
            }
        }
        
        /// <summary>
        /// Sends the encrypted credentials as the only parameter and carries no LoginResult header,
        /// so an authentication retry resends the same body. Only the clock and the cached
        /// LoginResult of the base class can change between the two attempts.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/LoginService/Login", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/LoginService/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/LoginService/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public SolreTra.GarvevexIII.Security.LoginResult Login(System.Xml.XmlNode encryptedData) {
            object[] results = this.Invoke("Login", new object[] {
                        encryptedData});
            // The result is returned to the caller only; this method does not store it in the
            // LoginResult property that header-carrying operations send.
            return ((SolreTra.GarvevexIII.Security.LoginResult)(results[0]));
        }
        
        /// <summary>
        /// Same shape as Login except for the parameter name. In wrapped literal style the
        /// parameter name becomes the request element name, so it must match the service.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/LoginService/LoginOverS" +
            "ecureConnection", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/LoginService/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/LoginService/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public SolreTra.GarvevexIII.Security.LoginResult LoginOverSecureConnection(System.Xml.XmlNode data) {
            object[] results = this.Invoke("LoginOverSecureConnection", new object[] {
                        data});
            return ((SolreTra.GarvevexIII.Security.LoginResult)(results[0]));
        }
        
        /// <summary>
        /// The SoapHeader attribute sends the LoginResult property of the base class as a SOAP
        /// header. The header value is read from that property when the request is built, so a
        /// retry after the base class replaces LoginResult sends the new value.
        /// </summary>
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/LoginService/Logou" +
            "t", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/LoginService/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/LoginService/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void Logout() {
            // An empty array, not null, stands for an operation with no parameters. The reply
            // array is discarded.
            this.Invoke("Logout", new object[0]);
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/LoginService/Login" +
            "ResetPassword", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/LoginService/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/LoginService/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int LoginResetPassword(string userName, string password, string newPassword) {
            // Arguments are placed by position, so their order must follow the method's parameter
            // order.
            object[] results = this.Invoke("LoginResetPassword", new object[] {
                        userName,
                        password,
                        newPassword});
            // The cast is an unboxing, so element zero must be a boxed int. The serializer
            // produces one from the declared return type.
            return ((int)(results[0]));
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/LoginService/Login" +
            "ResetPasswordOverSecureConnection", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/LoginService/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/LoginService/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int LoginResetPasswordOverSecureConnection(string userName, string password, string newPassword) {
            object[] results = this.Invoke("LoginResetPasswordOverSecureConnection", new object[] {
                        userName,
                        password,
                        newPassword});
            return ((int)(results[0]));
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/LoginService/GetPub" +
            "licKey", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/LoginService/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/LoginService/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetPublicKey() {
            // Takes no parameters and sends no LoginResult header. The retry on authentication
            // failure still applies because it comes from the shared Invoke.
            object[] results = this.Invoke("GetPublicKey", new object[0]);
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/LoginService/GetVal" +
            "idationRuleInstructions", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/LoginService/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/LoginService/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlDocument GetValidationRuleInstructions(string userName, string language) {
            // The reply is cast to XmlDocument, the declared return type the serializer uses to
            // read the response.
            object[] results = this.Invoke("GetValidationRuleInstructions", new object[] {
                        userName,
                        language});
            return ((System.Xml.XmlDocument)(results[0]));
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/LoginService/ResetC" +
            "hangePasswordForEnglishUser", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/LoginService/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/LoginService/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void ResetChangePasswordForEnglishUser(string userName) {
            // One of three operations here that have only a blocking form, with no Begin or End
            // pair in this class.
            this.Invoke("ResetChangePasswordForEnglishUser", new object[] {
                        userName});
        }

        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/LoginService/GetBlo" +
            "ckedPasswords", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/LoginService/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/LoginService/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlDocument GetBlockedPasswords(string userName, string language) {
            // Differs from GetBlockedPasswordList below by also sending a user name; both hand
            // back the reply as an XmlDocument.
            object[] results = this.Invoke("GetBlockedPasswords", new object[] {
                        userName,
                        language});
            return ((System.Xml.XmlDocument)(results[0]));
        }

        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/LoginService/GetBlo" +
            "ckedPasswordList", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/LoginService/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/LoginService/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlDocument GetBlockedPasswordList(string language) {
            object[] results = this.Invoke("GetBlockedPasswordList", new object[] {
                        language});
            return ((System.Xml.XmlDocument)(results[0]));
        }

        /// <summary>
        /// Sends the credentials in the body and the LoginResult header together. It is the
        /// three-argument form of the operation pair below.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/LoginService/Pare" +
            "nt", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/LoginService/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/LoginService/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        public string Parent(string username, string password, string hostname) {
            object[] results = this.Invoke("Parent", new object[] {
                        username,
                        password,
                        hostname});
            return ((string)(results[0]));
        }
        
        /// <summary>
        /// MessageName gives this overload its own SOAP operation name, because two web methods
        /// cannot share one. The Invoke call below uses that name rather than Parent.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/LoginService/Pare" +
            "ntWithVersionInfo", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/LoginService/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/LoginService/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.WebMethodAttribute(MessageName="ParentWithVersionInfo")]
        public string Parent(string username, string password, string hostname, string releaseVersion) {
            object[] results = this.Invoke("ParentWithVersionInfo", new object[] {
                        username,
                        password,
                        hostname,
                        releaseVersion});
            return ((string)(results[0]));
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/LoginService/Reve" +
            "rseParent", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/LoginService/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/LoginService/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ReverseParent(string username, string password, string hostname) {
            object[] results = this.Invoke("ReverseParent", new object[] {
                        username,
                        password,
                        hostname});
            return ((string)(results[0]));
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/LoginService/Pare" +
            "ntDevice", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/LoginService/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/LoginService/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ParentDevice(string username, string password) {
            object[] results = this.Invoke("ParentDevice", new object[] {
                        username,
                        password});
            return ((string)(results[0]));
        }
        
        /// <summary>
        /// Carries the LoginResult header like Logout; the bool reply is unboxed from element zero.
        /// </summary>
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/LoginService/Upda" +
            "teLinuxOSAccountPassword", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/LoginService/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/LoginService/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool UpdateLinuxOSAccountPassword(string newPassword) {
            object[] results = this.Invoke("UpdateLinuxOSAccountPassword", new object[] {
                        newPassword});
            return ((bool)(results[0]));
        }
        
        /// <summary>
        /// The BeginInvoke of the base class wraps the request in its own AsyncResult and registers
        /// a wait that aborts the web request once Timeout elapses. It completes that result from
        /// OnSoapResponse, including any authentication retry.
        /// </summary>
        public System.IAsyncResult BeginLogin(System.Xml.XmlNode encryptedData, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("Login", new object[] {
                        encryptedData}, callback, asyncState);
        }
        
        public System.IAsyncResult BeginLoginOverSecureConnection(System.Xml.XmlNode data, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("LoginOverSecureConnection", new object[] {
                        data}, callback, asyncState);
        }

        /// <summary>
        /// Builds the login node from plain credentials, then goes through the XmlNode overload, so
        /// the same timeout and retry handling apply. Finish it with EndLogin.
        /// </summary>
        public System.IAsyncResult BeginLogin(string username, string password,
                              System.AsyncCallback callersCallback, object callersState)
        {
            //
            // All login calls will have the same runtime pub key
            //

            System.Xml.XmlNode data = SolreTra.GarvevexIII.Security.SecurityUtils.
                ConstructSiteLogInXmlHeader("<RSAKeyValue><Modulus>o/bXEq2UCoqcRxhWYbFacMekK8414wdA2YuSCGYHsJZLppJec1xRMpfHjhou1RQBdNr7tRuIQIpe4Cypue5xic2DY5SY6nUhKjahAsEO7ADG1YNRlumoUZLKEJwTrRSkpWU8NusInFtXip8imlKwVez4c4AZtkkKK2U2oDz2nmU=</Modulus><Exponent>AQAB</Exponent></RSAKeyValue>",
                                                                username,
                                                                password);
            // Callback and state pass through untouched, so the caller's callback receives the
            // AsyncResult created by the base BeginInvoke, not anything made here.
            return BeginLogin(data, callersCallback, callersState);            
        }

        /// <summary>
        /// Passes the IAsyncResult to the EndInvoke of the base class, which casts it to
        /// AsyncResult&lt;object[]&gt;. Only a value returned by a Begin method of this class can
        /// be given here.
        /// </summary>
        public SolreTra.GarvevexIII.Security.LoginResult EndLogin(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((SolreTra.GarvevexIII.Security.LoginResult)(results[0]));
        }
        
        public SolreTra.GarvevexIII.Security.LoginResult EndLoginOverSecureConnection(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((SolreTra.GarvevexIII.Security.LoginResult)(results[0]));
        }

        /// <summary>
        /// As with every Begin method here, an authentication fault is retried inside the
        /// completion callback by a blocking call. That callback thread waits for the time request
        /// and the second call, which the timeout registered at start does not cover.
        /// </summary>
        public System.IAsyncResult BeginLogout(System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("Logout", new object[0], callback, asyncState);
        }
        
        public void EndLogout(System.IAsyncResult asyncResult) {
            // The reply array is dropped; the call only ends the operation started by BeginLogout.
            this.EndInvoke(asyncResult);
        }
        
        public System.IAsyncResult BeginLoginResetPassword(string userName, string password, string newPassword, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("LoginResetPassword", new object[] {
                        userName,
                        password,
                        newPassword}, callback, asyncState);
        }
        
        public int EndLoginResetPassword(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((int)(results[0]));
        }

        public System.IAsyncResult BeginLoginResetPasswordOverSecureConnection(string userName, string password, string newPassword, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("LoginResetPasswordOverSecureConnection", new object[] {
                        userName,
                        password,
                        newPassword}, callback, asyncState);
        }
        
        public int EndLoginResetPasswordOverSecureConnection(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((int)(results[0]));
        }

        public System.IAsyncResult BeginGetPublicKey(System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetPublicKey", new object[0], callback, asyncState);
        }
        
        public System.Xml.XmlNode EndGetPublicKey(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        public System.IAsyncResult BeginGetValidationRuleInstructions(string userName, string language, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetValidationRuleInstructions", new object[] {
                        userName,
                        language}, callback, asyncState);
        }
        
        public System.Xml.XmlDocument EndGetValidationRuleInstructions(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((System.Xml.XmlDocument)(results[0]));
        }

        public System.IAsyncResult BeginParent(string username, string password, string hostname, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("Parent", new object[] {
                        username,
                        password,
                        hostname}, callback, asyncState);
        }
        
        /// <summary>
        /// Uses the ParentWithVersionInfo operation name, matching the blocking four-argument
        /// Parent overload.
        /// </summary>
        public System.IAsyncResult BeginParentWithVersionInfo(string username, string password, string hostname, string releaseVersion, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("ParentWithVersionInfo", new object[] {
                        username,
                        password,
                        hostname,
                        releaseVersion}, callback, asyncState);
        }
        
        public string EndParentWithVersionInfo(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((string)(results[0]));
        }
        
        /// <summary>
        /// Performs the same string cast as EndParentWithVersionInfo; each should still be paired
        /// with its own Begin method for clarity.
        /// </summary>
        public string EndParent(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((string)(results[0]));
        }

        public System.IAsyncResult BeginReverseParent(string username, string password, string hostname, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("ReverseParent", new object[] {
                        username,
                        password,
                        hostname}, callback, asyncState);
        }
        
        public string EndReverseParent(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((string)(results[0]));
        }

        /// <summary>
        /// Sends credentials only, with no LoginResult header, unlike the Parent operations.
        /// </summary>
        public System.IAsyncResult BeginParentDevice(string username, string password, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("ParentDevice", new object[] {
                        username,
                        password}, callback, asyncState);
        }
        
        public string EndParentDevice(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((string)(results[0]));
        }

        public System.IAsyncResult BeginUpdateLinuxOSAccountPassword(string password, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("UpdateLinuxOSAccountPassword", new object[] {
                        password}, callback, asyncState);
        }
        
        public bool EndUpdateLinuxOSAccountPassword(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((bool)(results[0]));
        }
        
        /// <summary>
        /// A using block, or any call through an IDisposable reference, reaches this explicit
        /// implementation, which calls the base Dispose(true). Calling Dispose on a
        /// LoginService-typed reference instead reaches the public Dispose of the base class.
        /// </summary>
        void System.IDisposable.Dispose() {
            base.Dispose(true);
        }
    }
}

#pragma warning restore 1591
