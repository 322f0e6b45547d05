/*
 * Client-side SOAP proxies for four web services that manage directory users, directory settings,
 * domain lists, feature status and directory logins. Each proxy holds one endpoint address. That
 * address is set to a default by the parameterless constructor and can be moved to another host
 * and port by the two-argument constructor. Each sync method sends one named operation through
 * Invoke and casts the first reply value to its return type. The Begin/End pairs send the same
 * operation names through BeginInvoke and EndInvoke. SOAP headers come from members named in each
 * method's SoapHeader attributes, so those member names and the operation-name strings must stay
 * in step with the declarations.
 */
namespace SolreTra.GarvevexIII.WebReferences {
    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="ADSecurityServiceSoap", Namespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/")]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(SolreTra.GarvevexIII.Security.UserAuthenticationHeader))]
    public class AdAdministrationService : GarvevexSoapHttpClientProtocol, System.IDisposable, SolreTra.GarvevexIII.WebServices.Interfaces.IAsyncAdAdministrationService {
        
        /// <summary>
        /// Public because the SoapHeader attributes name this field as "annotationHeader"; renaming
        /// it breaks the header binding on SaveADConfig, AddADUsers, SaveADUsersInMSEARole,
        /// SaveADSecurityRecord, SaveObjectViewADDetail, SaveADUserDetail and DeleteADUser.
        /// </summary>
        public Annotation annotationHeader;
        
        /// <summary>
        /// Bound by the "sigHeader" SoapHeader attribute on the same write operations as
        /// annotationHeader, so the field name must match that string exactly. The value set here
        /// is read when each such call is made, not when it is assigned.
        /// </summary>
        public SolreTra.GarvevexIII.AuditTrails.Signature sigHeader;
        
        /// <remarks/>
        public Annotation AnnotationHeader {
            get {
                // The property and the field hold one shared value, so setting either changes the
                // annotation header sent by every later call that lists "annotationHeader".
                return this.annotationHeader;
            }
            set {
                this.annotationHeader = value;
            }
        }
        
        /// <remarks/>
        public SolreTra.GarvevexIII.AuditTrails.Signature SignatureHeader {
            get {
                // Reads and writes the same storage as the public sigHeader field, so a caller can
                // use either name and the next signed call sends whatever was set last.
                return this.sigHeader;
            }
            set {
                this.sigHeader = value;
            }
        }

        /// <remarks/>
        public AdAdministrationService(string targetHostName, int targetHostPort) : this() {
            // The chained this() runs first, so Url already holds the default address and the
            // builder starts from its scheme and path.
            System.UriBuilder ub = new System.UriBuilder(this.Url);
            // Only the authority part changes. For example, host "app01" and port 8080 keep the
            // http scheme and the .asmx path of the default and point them at app01 on port 8080.
            ub.Host = targetHostName; 
            ub.Port = targetHostPort;
            // The rebuilt string replaces the default, so every later Invoke or BeginInvoke on
            // this instance goes to the chosen host.
            this.Url = ub.ToString();
        }

        /// <remarks/>
        public AdAdministrationService() {
            // Default endpoint on the local machine. The two-argument constructor keeps this path,
            // so changing it here moves the path for both constructors.
            this.Url = "http://localhost/GarvevexIII/WS/Security/ActiveDirectory/ADSecurityService.asmx";
        }
        
        /// <remarks/>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtension()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/SynchronizeADUse" +
            "r", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode SynchronizeADUser(int userId) {
            // Invoke blocks until the reply arrives and looks up this method's attributes by the
            // name "SynchronizeADUser", so the string must match the method name. The LoginResult
            // header and the FFIHeaderExtension attribute apply to the call.
            object[] results = this.Invoke("SynchronizeADUser", new object[] {
                        userId});
            // The reply's first element is the operation's return value. A SOAP fault surfaces as
            // an exception from Invoke, so this line is reached only on a normal reply.
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        /// <remarks/>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtension()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("sigHeader")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("annotationHeader")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/SaveADConfig", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string SaveADConfig(System.Xml.XmlNode configNode) {
            // Write operation that carries three headers: the LoginResult member, sigHeader and
            // annotationHeader. Whatever those members hold at call time is sent.
            object[] results = this.Invoke("SaveADConfig", new object[] {
                        configNode});
            // The service returns a string for this save, and the cast passes it back unchanged.
            return ((string)(results[0]));
        }
        
        /// <remarks/>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtension()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/GetADConfig", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetADConfig() {
            // The empty array matches the operation's empty parameter list. The argument array
            // must line up one-to-one with the method's parameters.
            object[] results = this.Invoke("GetADConfig", new object[0]);
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        /// <remarks/>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtension()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("sigHeader")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("annotationHeader")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/AddADUsers", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode AddADUsers(System.Xml.XmlNode users) {
            // The whole users node is passed as the single wrapped argument of AddADUsers. It is
            // sent with the LoginResult, signature and annotation headers.
            object[] results = this.Invoke("AddADUsers", new object[] {
                        users});
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        /// <remarks/>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtension()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("sigHeader")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("annotationHeader")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/SaveADUsersInMSEARol" +
            "e", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int SaveADUsersInMSEARole(System.Xml.XmlNode roleDetails) {
            // The reply element is unboxed to int, so the service's return value must deserialize
            // as an int for this cast to succeed.
            object[] results = this.Invoke("SaveADUsersInMSEARole", new object[] {
                        roleDetails});
            return ((int)(results[0]));
        }
        
        /// <remarks/>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtension()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/GetADSecurityRecor" +
            "d", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetADSecurityRecord(int id, string type, int recordType, bool includeActionMap) {
            // Argument order must follow the parameter order id, type, recordType,
            // includeActionMap, because the wrapped request is built positionally from this array.
            object[] results = this.Invoke("GetADSecurityRecord", new object[] {
                        id,
                        type,
                        recordType,
                        includeActionMap});
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("sigHeader")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("annotationHeader")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/SaveADSecurityReco" +
            "rd", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string SaveADSecurityRecord(int ownerId, string ownerType, System.Xml.XmlNode securityRecord) {
            // The parameter order is ownerId, ownerType, securityRecord. This method lists the
            // three SoapHeader attributes but no FFIHeaderExtension attribute, unlike the other
            // write operations here.
            object[] results = this.Invoke("SaveADSecurityRecord", new object[] {
                        ownerId,
                        ownerType,
                        securityRecord});
            // The string reply is returned to the sync caller. The async End counterpart further
            // down handles it differently.
            return ((string)(results[0]));
        }
        
        /// <remarks/>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtension()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/GetObjectViewADDeta" +
            "il", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetObjectViewADDetail(int classId, string classVersion, string uniqueId) {
            // The three identifiers go out in declaration order. Only the LoginResult header is
            // attached, since this is a read operation.
            object[] results = this.Invoke("GetObjectViewADDetail", new object[] {
                        classId,
                        classVersion,
                        uniqueId});
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        /// <remarks/>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtension()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("sigHeader")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("annotationHeader")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/SaveObjectViewADDe" +
            "tail", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode SaveObjectViewADDetail(System.Xml.XmlNode objectViewDetail) {
            // Write operation with all three headers. The reply is a node rather than a status
            // value.
            object[] results = this.Invoke("SaveObjectViewADDetail", new object[] {
                        objectViewDetail});
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        /// <remarks/>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtension()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/GetADUserDetail", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetADUserDetail(int id, string optionlist, bool sumproperties) {
            // The optionlist string and the sumproperties flag are passed through as given,
            // without any checks on the client side.
            object[] results = this.Invoke("GetADUserDetail", new object[] {
                        id,
                        optionlist,
                        sumproperties});
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        /// <remarks/>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtension()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("sigHeader")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("annotationHeader")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/SaveADUserDetail", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int SaveADUserDetail(int userId, System.Xml.XmlNode userDetails) {
            // The userId and the detail node form the wrapped request in that order. The int reply
            // is unboxed below.
            object[] results = this.Invoke("SaveADUserDetail", new object[] {
                        userId,
                        userDetails});
            // The cast to int requires a boxed int in the first reply slot.
            return ((int)(results[0]));
        }
        
        /// <remarks/>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtension()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/GetADUsersInMSEARol" +
            "e", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetADUsersInMSEARole(int roleId) {
            // Read of the users attached to one role, sent with only the LoginResult header.
            object[] results = this.Invoke("GetADUsersInMSEARole", new object[] {
                        roleId});
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        /// <remarks/>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtension()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/GetADUsers", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetADUsers() {
            // Sync version that returns the raw node. The async pair BeginGetAdUsers/EndGetAdUsers
            // instead returns a typed ADUsers object.
            object[] results = this.Invoke("GetADUsers", new object[0]);
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        /// <remarks/>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtension()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("sigHeader")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("annotationHeader")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/DeleteADUser", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void DeleteADUser(int userId) {
            // The reply array is ignored because the operation returns nothing. Invoke still
            // throws on a SOAP fault, so the caller learns of a failure only through that
            // exception.
            this.Invoke("DeleteADUser", new object[] {
                        userId});
        }
        
        /// <remarks/>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtension()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/GetActiveDirectory" +
            "FeatureDetail", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetActiveDirectoryFeatureDetail() {
            // Read with no arguments and only the LoginResult header.
            object[] results = this.Invoke("GetActiveDirectoryFeatureDetail", new object[0]);
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginAddADUsers(System.Xml.XmlNode Users, System.AsyncCallback callback, object asyncState) {
            // BeginInvoke finds the attributes of the sync AddADUsers method through this name, so
            // both async routes get the same headers, extension and action. The call returns at
            // once with an IAsyncResult, and callback runs when the reply arrives.
            return this.BeginInvoke("AddADUsers", new object[] {
                        Users}, callback, asyncState);
        }
        
        /// <remarks/>
        public System.Xml.XmlNode EndAddADUsers(System.IAsyncResult asyncResult) {
            // EndInvoke waits if the call is still running and rethrows any fault. It must be
            // given the IAsyncResult returned by the matching Begin call on this instance.
            object[] results = this.EndInvoke(asyncResult);
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginSaveADUsersInMSEARole(System.Xml.XmlNode roleDetails, System.AsyncCallback callback, object asyncState) {
            // Same operation as SaveADUsersInMSEARole, so the signature and annotation headers set
            // on this instance at Begin time are sent.
            return this.BeginInvoke("SaveADUsersInMSEARole", new object[] {
                        roleDetails}, callback, asyncState);
        }
        
        /// <remarks/>
        public int EndSaveADUsersInMSEARole(System.IAsyncResult asyncResult) {
            // Mirrors the sync version: the first reply element is unboxed to int.
            object[] results = this.EndInvoke(asyncResult);
            return ((int)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetADSecurityRecord(int id, string type, int recordType, bool includeActionMap, System.AsyncCallback callback, object asyncState) {
            // The four arguments keep the same positional order as the sync GetADSecurityRecord.
            return this.BeginInvoke("GetADSecurityRecord", new object[] {
                        id,
                        type,
                        recordType,
                        includeActionMap}, callback, asyncState);
        }
        
        /// <remarks/>
        public System.Xml.XmlNode EndGetADSecurityRecord(System.IAsyncResult asyncResult) {
            // Returns the node from the first reply element, as the sync version does.
            object[] results = this.EndInvoke(asyncResult);
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginSaveADSecurityRecord(int ownerId, string ownerType, System.Xml.XmlNode securityRecord, System.AsyncCallback callback, object asyncState) {
            // Shares its operation name with BeginSaveActiveDirectorySecurityRecord, so both send
            // identical requests.
            return this.BeginInvoke("SaveADSecurityRecord", new object[] {
                        ownerId,
                        ownerType,
                        securityRecord}, callback, asyncState);
        }
        
        /// <remarks/>
        public string EndSaveADSecurityRecord(System.IAsyncResult asyncResult) {
            // Returns the service's string reply, unlike EndSaveActiveDirectorySecurityRecord.
            object[] results = this.EndInvoke(asyncResult);
            return ((string)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetADUserDetail(int id, string optionlist, bool sumproperties, System.AsyncCallback callback, object asyncState) {
            // Starts GetADUserDetail with id, optionlist and sumproperties in that order.
            return this.BeginInvoke("GetADUserDetail", new object[] {
                        id,
                        optionlist,
                        sumproperties}, callback, asyncState);
        }
        
        /// <remarks/>
        public System.Xml.XmlNode EndGetADUserDetail(System.IAsyncResult asyncResult) {
            // Hands back the detail node from the first reply element.
            object[] results = this.EndInvoke(asyncResult);
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetAdUsers(System.AsyncCallback callback, object asyncState) {
            // The method name is spelled GetAdUsers, but the operation string is "GetADUsers", and
            // that string must match the sync method's name for the attribute lookup.
            return this.BeginInvoke("GetADUsers", new object[0], callback, asyncState);
        }
        
        /// <remarks/>
        public SolreTra.GarvevexIII.Security.ADUsers EndGetAdUsers(System.IAsyncResult asyncResult) {
            // Completes the call and rethrows any fault before the reply is read.
            object[] results = this.EndInvoke(asyncResult);
            // Unlike the other End methods, the reply node is not returned as is. It is handed to
            // XmlCereal.Deserialize, which converts it to an ADUsers object.
            return SolreTra.Garvevex.XmlCereal.Deserialize<SolreTra.GarvevexIII.Security.ADUsers>((System.Xml.XmlNode)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginSaveADUserDetail(int userId, System.Xml.XmlNode userDetails, System.AsyncCallback callback, object asyncState) {
            // Starts SaveADUserDetail. BeginSaveActiveDirectoryUserDetail sends the same
            // operation.
            return this.BeginInvoke("SaveADUserDetail", new object[] {
                        userId,
                        userDetails}, callback, asyncState);
        }
        
        /// <remarks/>
        public int EndSaveADUserDetail(System.IAsyncResult asyncResult) {
            // Unboxes the int reply, as the sync SaveADUserDetail does.
            object[] results = this.EndInvoke(asyncResult);
            return ((int)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetADUsersInMSEARole(int roleId, System.AsyncCallback callback, object asyncState) {
            // Starts GetADUsersInMSEARole for one role id. BeginGetActiveDirectoryUsersInRole
            // sends the same request.
            return this.BeginInvoke("GetADUsersInMSEARole", new object[] {
                        roleId}, callback, asyncState);
        }
        
        /// <remarks/>
        public System.Xml.XmlNode EndGetADUsersInMSEARole(System.IAsyncResult asyncResult) {
            // Returns the role membership node.
            object[] results = this.EndInvoke(asyncResult);
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetActiveDirectoryFeatureDetail(System.AsyncCallback callback, object asyncState) {
            // Starts the feature-detail read with no arguments.
            return this.BeginInvoke("GetActiveDirectoryFeatureDetail", new object[0], callback, asyncState);
        }
        
        /// <remarks/>
        public System.Xml.XmlNode EndGetActiveDirectoryFeatureDetail(System.IAsyncResult asyncResult) {
            // Returns the feature detail node.
            object[] results = this.EndInvoke(asyncResult);
            return ((System.Xml.XmlNode)(results[0]));
        }

        /// <remarks/>
        public System.IAsyncResult BeginSaveActiveDirectoryConfiguration(System.Xml.XmlNode configurationDetail, System.AsyncCallback callback, object asyncState) {
            // The name differs from the operation it sends: this starts SaveADConfig, so the sync
            // method's three headers apply.
            return this.BeginInvoke("SaveADConfig", new object[] {
                        configurationDetail}, callback, asyncState);
        }
        
        /// <remarks/>
        public string EndSaveActiveDirectoryConfiguration(System.IAsyncResult asyncResult) {
            // Returns the string reply of SaveADConfig.
            object[] results = this.EndInvoke(asyncResult);
            return ((string)(results[0]));
        }

        /// <remarks/>
        public System.IAsyncResult BeginSynchronizeActiveDirectoryUser(int userId, System.AsyncCallback callback, object asyncState) {
            // Starts SynchronizeADUser. The longer method name maps to the shorter operation
            // string.
            return this.BeginInvoke("SynchronizeADUser", new object[] {
                        userId}, callback, asyncState);
        }
        
        /// <remarks/>
        public System.Xml.XmlNode EndSynchronizeActiveDirectoryUser(System.IAsyncResult asyncResult) {
            // Returns the synchronization reply node.
            object[] results = this.EndInvoke(asyncResult);
            return ((System.Xml.XmlNode)(results[0]));
        }

        /// <remarks/>
        public System.IAsyncResult BeginAddActiveDirectoryUsers(System.Xml.XmlNode users, System.AsyncCallback callback, object asyncState) {
            // Sends the same AddADUsers request as BeginAddADUsers, so either pair can be used.
            // Each End must still be paired with its own Begin result.
            return this.BeginInvoke("AddADUsers", new object[] {
                        users}, callback, asyncState);
        }
        
        /// <remarks/>
        public System.Xml.XmlNode EndAddActiveDirectoryUsers(System.IAsyncResult asyncResult) {
            // Same cast as EndAddADUsers.
            object[] results = this.EndInvoke(asyncResult);
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginSaveActiveDirectoryUserDetail(int userId, System.Xml.XmlNode userDetail, System.AsyncCallback callback, object asyncState) {
            // Starts SaveADUserDetail, with userId first and then the detail node.
            return this.BeginInvoke("SaveADUserDetail", new object[] {
                        userId,
                        userDetail}, callback, asyncState);
        }
        
        /// <remarks/>
        public int EndSaveActiveDirectoryUserDetail(System.IAsyncResult asyncResult) {
            // Unboxes the int reply.
            object[] results = this.EndInvoke(asyncResult);
            return ((int)(results[0]));
        }

        /// <remarks/>
        public System.IAsyncResult BeginSaveActiveDirectoryUsersInRole(System.Xml.XmlNode roleDetails, System.AsyncCallback callback, object asyncState) {
            // Starts SaveADUsersInMSEARole under a name without the role-type prefix.
            return this.BeginInvoke("SaveADUsersInMSEARole", new object[] {
                        roleDetails}, callback, asyncState);
        }
        
        /// <remarks/>
        public int EndSaveActiveDirectoryUsersInRole(System.IAsyncResult asyncResult) {
            // Unboxes the int reply of the role save.
            object[] results = this.EndInvoke(asyncResult);
            return ((int)(results[0]));
        }

        /// <remarks/>
        public System.IAsyncResult BeginDeleteActiveDirectoryUser(int userId, System.AsyncCallback callback, object asyncState) {
            // Starts DeleteADUser. The sync method's signature and annotation headers are sent.
            return this.BeginInvoke("DeleteADUser", new object[] {
                        userId}, callback, asyncState);
        }
        
        /// <remarks/>
        public void EndDeleteActiveDirectoryUser(System.IAsyncResult asyncResult) {
            // No value comes back. Calling this still matters, because EndInvoke is where a failed
            // delete surfaces as an exception.
            this.EndInvoke(asyncResult);
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginSaveActiveDirectorySecurityRecord(int ownerId, string ownerType, System.Xml.XmlNode securityRecord, System.AsyncCallback callback, object asyncState) {
            // Sends the same SaveADSecurityRecord request as BeginSaveADSecurityRecord.
            return this.BeginInvoke("SaveADSecurityRecord", new object[] {
                        ownerId,
                        ownerType,
                        securityRecord}, callback, asyncState);
        }
        
        /// <remarks/>
        public bool EndSaveActiveDirectorySecurityRecord(System.IAsyncResult asyncResult) {
            // EndInvoke rethrows any fault, so reaching the return means the call completed. The
            // string reply in the results array is not passed on.
            object[] results = this.EndInvoke(asyncResult);
            // The caller receives true rather than the service's string. Use
            // EndSaveADSecurityRecord when the string is needed.
            return true;
        }

        /// <remarks/>
        public System.IAsyncResult BeginGetActiveDirectoryUsersInRole(int roleId, System.AsyncCallback callback, object asyncState) {
            // Starts GetADUsersInMSEARole for the given role id.
            return this.BeginInvoke("GetADUsersInMSEARole", new object[] {
                        roleId}, callback, asyncState);
        }
        
        /// <remarks/>
        public System.Xml.XmlNode EndGetActiveDirectoryUsersInRole(System.IAsyncResult asyncResult) {
            // Returns the role membership node.
            object[] results = this.EndInvoke(asyncResult);
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetActiveDirectoryConfiguration(System.AsyncCallback callback, object asyncState) {
            // Starts GetADConfig, which takes no arguments and sends only the LoginResult header.
            return this.BeginInvoke("GetADConfig", new object[0], callback, asyncState);
        }
        
        /// <remarks/>
        public System.Xml.XmlNode EndGetActiveDirectoryConfiguration(System.IAsyncResult asyncResult) {
            // Returns the configuration node.
            object[] results = this.EndInvoke(asyncResult);
            return ((System.Xml.XmlNode)(results[0]));
        }

        /// <summary>
        /// An explicit interface implementation. Disposal through IDisposable, such as a using
        /// block, comes here, while calling Dispose() on the class reference reaches the inherited
        /// public method instead.
        /// </summary>
        void System.IDisposable.Dispose() {
            base.Dispose(true);
        }
    }
    
    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="GetActiveDirectoryDomainsSoap", Namespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/")]
    public class AdDomainsServiceProxy : GarvevexSoapHttpClientProtocol, System.IDisposable {
        /// <remarks/>
        public AdDomainsServiceProxy(string targetHostName, int targetHostPort) : this() {
            // Runs after the parameterless constructor, so the builder starts from the default
            // domains address and keeps its path.
            System.UriBuilder ub = new System.UriBuilder(this.Url);
            ub.Host = targetHostName; 
            ub.Port = targetHostPort;
            // Every later call on this proxy uses the rebuilt address.
            this.Url = ub.ToString();
        }

        /// <remarks/>
        public AdDomainsServiceProxy() {
            // Default endpoint for the domain-listing service on the local machine.
            this.Url = "http://localhost/GarvevexIII/WS/Security/ActiveDirectory/GetActiveDirectoryDomains.asmx";
        }
        
        /// <remarks/>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtension()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/GetDomains", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string[] GetDomains() {
            // Only the LoginResult header and the FFIHeaderExtension attribute apply. This proxy
            // declares no signature or annotation members.
            object[] results = this.Invoke("GetDomains", new object[0]);
            // The reply's first element is cast to a string array of domain names, as returned by
            // the service.
            return ((string[])(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetDomains(System.AsyncCallback callback, object asyncState) {
            // Starts GetDomains through the sync method's attributes, found by name.
            return this.BeginInvoke("GetDomains", new object[0], callback, asyncState);
        }
        
        /// <remarks/>
        public string[] EndGetDomains(System.IAsyncResult asyncResult) {
            // Waits for and completes the call, rethrowing any fault.
            object[] results = this.EndInvoke(asyncResult);
            // Same cast as the sync GetDomains.
            return ((string[])(results[0]));
        }
        
        /// <summary>
        /// Routes IDisposable disposal to Dispose(true), as the other proxies here do.
        /// </summary>
        void System.IDisposable.Dispose() {
            base.Dispose(true);
        }
    }
    
    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="GetActiveDirectoryFeatureStatusSoap", Namespace="http://solretra.com/GarvevexIII/WebServices/Security/")]
    public class AdFeatureStatusProxy : GarvevexSoapHttpClientProtocol, System.IDisposable {
        /// <remarks/>
        public AdFeatureStatusProxy(string targetHostName, int targetHostPort) : this() {
            // Same host and port rewrite as the other proxies, applied to the feature-status path.
            System.UriBuilder ub = new System.UriBuilder(this.Url);
            ub.Host = targetHostName; 
            ub.Port = targetHostPort;
            this.Url = ub.ToString();
        }

        /// <remarks/>
        public AdFeatureStatusProxy() {
            // This service sits under a different path and binding namespace from the directory
            // services above, as its attributes show.
            this.Url = "http://localhost/GarvevexIII/WS/Security/GetActiveDirectoryFeatureStatus.asmx";
        }
        
        /// <remarks/>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtension()]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/GetFeatureStatus", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetFeatureStatus() {
            // No SoapHeader attribute is present, so no LoginResult header is sent. Only the
            // FFIHeaderExtension attribute applies.
            object[] results = this.Invoke("GetFeatureStatus", new object[0]);
            // Returns the feature status node from the first reply element.
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetFeatureStatus(System.AsyncCallback callback, object asyncState) {
            // Starts GetFeatureStatus through the sync method's attributes.
            return this.BeginInvoke("GetFeatureStatus", new object[0], callback, asyncState);
        }
        
        /// <remarks/>
        public System.Xml.XmlNode EndGetFeatureStatus(System.IAsyncResult asyncResult) {
            // Completes the status call and returns its node.
            object[] results = this.EndInvoke(asyncResult);
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        /// <summary>
        /// Explicit IDisposable implementation that calls Dispose(true).
        /// </summary>
        void System.IDisposable.Dispose() {
            base.Dispose(true);
        }
    }
    
    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="ValidateADUserSoap", Namespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/")]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(SolreTra.GarvevexIII.Security.UserAuthenticationHeader))]
    public class AdLoginService : GarvevexSoapHttpClientProtocol, System.IDisposable, SolreTra.GarvevexIII.WebServices.Interfaces.IAsyncAdLoginService {

        /// <remarks/>
        public AdLoginService(string targetHostName, int targetHostPort) : this() {
            // Points the login proxy at another host and port while keeping the default path.
            System.UriBuilder ub = new System.UriBuilder(this.Url);
            ub.Host = targetHostName; 
            ub.Port = targetHostPort;
            this.Url = ub.ToString();
        }

        /// <remarks/>
        public AdLoginService() {
            // Default endpoint for the directory login service.
            this.Url = "http://localhost/GarvevexIII/WS/Security/ActiveDirectory/ValidateADUser.asmx";
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/LoginADUserOverSecu" +
            "reConnection", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public SolreTra.GarvevexIII.Security.LoginResult LoginADUserOverSecureConnection(System.Xml.XmlNode data) {
            // This call has no SoapHeader or FFIHeaderExtension attribute, so the request carries
            // only the data node and sends no LoginResult header.
            object[] results = this.Invoke("LoginADUserOverSecureConnection", new object[] {
                        data});
            // The reply is cast to a LoginResult object rather than a raw node.
            return ((SolreTra.GarvevexIII.Security.LoginResult)(results[0]));
        }
        
        /// <remarks/>
        [SolreTra.GarvevexIII.Security.FFIHeaderExtension()]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/LogoutADUser", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/ActiveDirectory/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void LogoutADUser() {
            // Sends the LoginResult member as a header. With no return value, failure shows only
            // as an exception from Invoke.
            this.Invoke("LogoutADUser", new object[0]);
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginLoginADUserOverSecureConnection(System.Xml.XmlNode data, System.AsyncCallback callback, object asyncState) {
            // Starts LoginADUserOverSecureConnection. Like the sync call, it attaches no headers.
            return this.BeginInvoke("LoginADUserOverSecureConnection", new object[] {
                        data}, callback, asyncState);
        }
        
        /// <remarks/>
        public SolreTra.GarvevexIII.Security.LoginResult EndLoginADUserOverSecureConnection(System.IAsyncResult asyncResult) {
            // Completes the login and returns the LoginResult from the first reply element.
            object[] results = this.EndInvoke(asyncResult);
            return ((SolreTra.GarvevexIII.Security.LoginResult)(results[0]));
        }
        
        /// <remarks/>
        public SolreTra.GarvevexIII.Security.LoginResult EndLoginADUser(System.IAsyncResult asyncResult) {
            // Performs the same EndInvoke and cast as EndLoginADUserOverSecureConnection, so the
            // reply's first element must be a LoginResult.
            object[] results = this.EndInvoke(asyncResult);
            return ((SolreTra.GarvevexIII.Security.LoginResult)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginLogoutADUser(System.AsyncCallback callback, object asyncState) {
            // Starts LogoutADUser using the sync method's LoginResult header.
            return this.BeginInvoke("LogoutADUser", new object[0], callback, asyncState);
        }
        
        /// <remarks/>
        public void EndLogoutADUser(System.IAsyncResult asyncResult) {
            // Completes the logout. Any fault from the service is rethrown here.
            this.EndInvoke(asyncResult);
        }
        
        /// <summary>
        /// Explicit IDisposable implementation that calls Dispose(true), so a using block around
        /// this proxy disposes it through this path.
        /// </summary>
        void System.IDisposable.Dispose() {
            base.Dispose(true);
        }
    }
}
