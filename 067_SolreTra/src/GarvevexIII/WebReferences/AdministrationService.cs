/*
 * A SOAP client for the security administration web service, covering users, groups, passwords,
 * security records, object views, site-director parenting and security-key refresh. Each
 * synchronous method puts its arguments into an object array, in the order the service expects
 * them, and passes that array with its own method name to the inherited Invoke. It then casts the
 * first element of the returned array to its return type. The Begin/End pairs do the same through
 * BeginInvoke and EndInvoke, and several of them send a different operation than their names
 * suggest. The target Url is set once in a constructor, and the signature and annotation header
 * fields must be assigned before calling any method that declares them.
 */
namespace SolreTra.GarvevexIII.WebReferences {
    using System;
    using System.Web.Services;
    using System.Diagnostics;
    using System.Web.Services.Protocols;
    using System.Xml.Serialization;
    using System.ComponentModel;
    using SolreTra.GarvevexIII.Security;
    using SolreTra.GarvevexIII.AuditTrails;
    using SolreTra.GarvevexIII.WebServices.Interfaces;
    
    
    /// <summary>
    /// The debugger steps over these members rather than into them, and the designer category makes
    /// design tools open the class as code instead of as a component surface. The binding name and
    /// namespace have to agree with the service's own description, or the SOAP messages will not
    /// match.
    /// </summary>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="AdministrationServiceSoap", Namespace="http://solretra.com/GarvevexIII/WebServices/Security/")]
    public class AdministrationService : GarvevexSoapHttpClientProtocol, IAsyncAdministrationService {
        
        /// <summary>
        /// Sent as a SOAP header by every method that names annotationHeader in a
        /// SoapHeaderAttribute. The framework finds it by that exact member name, so renaming the
        /// field without changing those attribute strings breaks the header binding.
        /// </summary>
        public Annotation annotationHeader;
        
        /// <summary>
        /// Sent as a SOAP header by the methods that name sigHeader in their SoapHeaderAttribute.
        /// As with annotationHeader, the binding is by field name, so the field name and the
        /// attribute strings must stay identical.
        /// </summary>
        public Signature sigHeader;
        
        /// <summary>
        /// Reads and writes the same storage as the public annotationHeader field, so a value set
        /// through either one is the value the next header-bearing call sends.
        /// </summary>
        public Annotation AnnotationHeader {
            get {
                return this.annotationHeader;
            }
            set {
                this.annotationHeader = value;
            }
        }
        
        /// <summary>
        /// Reads and writes the same storage as the public sigHeader field. Set it before calling a
        /// method whose attributes include sigHeader, because the header is read from the field at
        /// call time.
        /// </summary>
        public Signature SignatureHeader {
            get {
                return this.sigHeader;
            }
            set {
                this.sigHeader = value;
            }
        }
        
        /// <summary>
        /// Points the proxy at the service on the local machine. It produces the same Url as the
        /// host-taking constructor does when it is given a null or empty host.
        /// </summary>
        public AdministrationService() {
            this.Url = "http://localhost/GarvevexIII/WS/Security/AdminService.asmx";
        }

        /// <summary>
        /// Builds the endpoint from a caller-supplied host. The host is inserted verbatim between
        /// the fixed http scheme and the fixed service path, so a value that includes a port, such
        /// as a machine name followed by a colon and a port number, carries that port into the Url
        /// unchanged.
        /// </summary>
        public AdministrationService(string sHost)
        {
            // A null or empty host falls back to localhost, so this constructor then behaves like
            // the parameterless one. A string made only of whitespace is not caught here and is
            // inserted as it stands.
            if ( string.IsNullOrEmpty( sHost ) )
            {
                sHost = "localhost";
            }

            // The scheme and path are fixed, so only the host part can vary between instances. To
            // reach a service at a different path, set Url directly after construction.
            this.Url = String.Format( "http://{0}/GarvevexIII/WS/Security/AdminService.asmx", sHost );
        }

        /// <summary>
        /// The string in SoapHeaderAttribute names a member whose value travels as a SOAP header.
        /// The SoapAction and the request and response namespaces must match the server's operation
        /// exactly, because the wrapped literal style wraps the parameters in an element named
        /// after the operation.
        /// </summary>
        [FFIHeaderExtensionAttribute]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/AddUser", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int AddUser(System.Xml.XmlNode encryptedData) {
            // Invoke reads this method's SOAP attributes by the name string, so the string must
            // stay equal to a method name in this class. The array order must match the parameter
            // order of the wire operation.
            object[] results = this.Invoke("AddUser", new object[] {
                        encryptedData});
            // Invoke puts the return value first in its result array. Unboxing to int throws if
            // the service returns nothing or returns a different type.
            return ((int)(results[0]));
        }
        
        /// <summary>
        /// Sends only the login header. The sync variant SaveUserDetailOverSecureConnection sends
        /// the same two arguments but also carries the signature and annotation headers.
        /// </summary>
        [FFIHeaderExtensionAttribute]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/SaveUserDetail", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int SaveUserDetail(int copyOfUserId, System.Xml.XmlNode userDetails) {
            object[] results = this.Invoke("SaveUserDetail", new object[] {
                        copyOfUserId,
                        userDetails});
            return ((int)(results[0]));
        }
        
        /// <summary>
        /// Besides the login header, this operation sends sigHeader and annotationHeader, so both
        /// should be set on the instance before it is called. BeginSaveUserDetail also goes through
        /// this operation, not through plain SaveUserDetail.
        /// </summary>
        [FFIHeaderExtensionAttribute]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("sigHeader")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("annotationHeader")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/SaveUserDetailOverSecureConnect" +
            "ion", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int SaveUserDetailOverSecureConnection(int copyOfUserId, System.Xml.XmlNode userDetails) {
            object[] results = this.Invoke("SaveUserDetailOverSecureConnection", new object[] {
                        copyOfUserId,
                        userDetails});
            return ((int)(results[0]));
        }
        
        /// <summary>
        /// Sends the user id and the boolean status in that order, with only the login header.
        /// BeginUpdateTermsAndConditions and EndUpdateTermsAndConditions offer the same call
        /// asynchronously.
        /// </summary>
        [FFIHeaderExtensionAttribute]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/UpdateTermsAndConditions", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int UpdateTermsAndConditions(int userId, bool status) {
            object[] results = this.Invoke("UpdateTermsAndConditions", new object[] {
                        userId,
                        status});
            return ((int)(results[0]));
        }
        
        /// <summary>
        /// Carries both signature and annotation headers. The object-view detail node goes out as
        /// the only body argument, and the service's reply comes back as an XML node, which may be
        /// null if the response element is empty.
        /// </summary>
        [FFIHeaderExtensionAttribute]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("sigHeader")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("annotationHeader")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/SaveObjectViewDetail", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode SaveObjectViewDetail(System.Xml.XmlNode objectViewDetail) {
            object[] results = this.Invoke("SaveObjectViewDetail", new object[] {
                        objectViewDetail});
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        /// <summary>
        /// The argument order is details first, then the id to copy from. BeginSaveRoleDetail
        /// reorders its own parameters to fit this order, so changing it here means changing that
        /// method as well.
        /// </summary>
        [FFIHeaderExtensionAttribute]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("sigHeader")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("annotationHeader")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/SaveGroupDetail", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int SaveGroupDetail(System.Xml.XmlNode groupDetails, int copyOfGroupId) {
            object[] results = this.Invoke("SaveGroupDetail", new object[] {
                        groupDetails,
                        copyOfGroupId});
            return ((int)(results[0]));
        }
        
        /// <summary>
        /// All four values go out in declaration order, with signature and annotation headers.
        /// BeginAddRole sends the same operation under role-named parameters, so the two must stay
        /// in step.
        /// </summary>
        [FFIHeaderExtensionAttribute]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("sigHeader")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("annotationHeader")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/AddGroup", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int AddGroup(string groupName, string groupDescription, bool userDefined, int groupId) {
            object[] results = this.Invoke("AddGroup", new object[] {
                        groupName,
                        groupDescription,
                        userDefined,
                        groupId});
            return ((int)(results[0]));
        }
        
        /// <summary>
        /// Takes no arguments, so Invoke gets an empty array. The raw XML node is returned, whereas
        /// EndGetUsers turns the same operation's reply into a typed Users object.
        /// </summary>
        [FFIHeaderExtensionAttribute]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/GetUsers", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetUsers() {
            // An empty array, not null, is passed because the wrapped request element still has to
            // be written with no children.
            object[] results = this.Invoke("GetUsers", new object[0]);
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        /// <summary>
        /// The same shape as GetUsers, but it asks for the GetAllUsers operation. What separates
        /// the two result sets is decided by the service, not by this proxy.
        /// </summary>
        [FFIHeaderExtensionAttribute]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/GetAllUsers", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetAllUsers() {
            object[] results = this.Invoke("GetAllUsers", new object[0]);
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        /// <summary>
        /// The user id and an option string go out in that order, and optionList is passed through
        /// without any checking. BeginGetUserDetail and EndGetUserDetail offer the same operation
        /// asynchronously.
        /// </summary>
        [FFIHeaderExtensionAttribute]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/GetUserDetail", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetUserDetail(int userId, string optionList) {
            object[] results = this.Invoke("GetUserDetail", new object[] {
                        userId,
                        optionList});
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        /// <summary>
        /// A read operation that still sends the signature and annotation headers, unlike the other
        /// Get methods here. It returns an int code from the service.
        /// </summary>
        [FFIHeaderExtensionAttribute]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("sigHeader")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("annotationHeader")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/GetAccessType", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int GetAccessType(int userId) {
            object[] results = this.Invoke("GetAccessType", new object[] {
                        userId});
            return ((int)(results[0]));
        }
        
        /// <summary>
        /// Three identifying values are sent in the order class id, class version, unique id. The
        /// reply is an XML node.
        /// </summary>
        [FFIHeaderExtensionAttribute]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/GetObjectViewDetail", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetObjectViewDetail(int classId, string classVersion, string uniqueId) {
            object[] results = this.Invoke("GetObjectViewDetail", new object[] {
                        classId,
                        classVersion,
                        uniqueId});
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        /// <summary>
        /// A parameterless read returning the group list as XML, with only the login header.
        /// </summary>
        [FFIHeaderExtensionAttribute]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/GetGroups", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetGroups() {
            object[] results = this.Invoke("GetGroups", new object[0]);
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        /// <summary>
        /// Looks up groups by user id. The parameter is spelled userID, but on the wire only its
        /// position in the array matters to Invoke.
        /// </summary>
        [FFIHeaderExtensionAttribute]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/GetGroupsForUser", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetGroupsForUser(int userID) {
            object[] results = this.Invoke("GetGroupsForUser", new object[] {
                        userID});
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        /// <summary>
        /// Fetches one group's detail node by id with the login header only.
        /// </summary>
        [FFIHeaderExtensionAttribute]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/GetGroupDetail", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetGroupDetail(int groupId) {
            object[] results = this.Invoke("GetGroupDetail", new object[] {
                        groupId});
            return ((System.Xml.XmlNode)(results[0]));
        }

        /// <summary>
        /// Uses the same attribute set as its neighbours, only laid out over several lines. The
        /// SoapAction and namespaces follow the same pattern as every other operation in this
        /// class.
        /// </summary>
        [FFIHeaderExtensionAttribute]
        [System.Web.Services.Protocols.SoapHeaderAttribute( "LoginResult" )]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute( "http://solretra.com/GarvevexIII/WebServices/Security/GetAdminNavViews",
            RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", 
            ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", 
            Use=System.Web.Services.Description.SoapBindingUse.Literal, 
            ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped )]
        public System.Xml.XmlNode GetAdminNavViews( string reference, bool getAssigned )
        {
            // The method call has no this qualifier, but it is still the inherited Invoke. The
            // reference string comes first and the boolean flag second.
            object[] results = Invoke( "GetAdminNavViews", new object[] { reference, getAssigned } );
            return (System.Xml.XmlNode)( results[0] );
        }
        
        /// <summary>
        /// Returns nothing, so it gives back no status value. A fault raised by the service reaches
        /// the caller as an exception thrown from Invoke.
        /// </summary>
        [FFIHeaderExtensionAttribute]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("sigHeader")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("annotationHeader")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/DeleteUser", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void DeleteUser(int userId) {
            // The result array is not read, because the operation has no return value to cast.
            object[] results = this.Invoke("DeleteUser", new object[] {
                        userId});
        }
        
        /// <summary>
        /// A void delete that sends the signature and annotation headers. BeginDeleteRole and
        /// EndDeleteRole reach the same operation under role naming.
        /// </summary>
        [FFIHeaderExtensionAttribute]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("sigHeader")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("annotationHeader")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/DeleteGroup", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void DeleteGroup(int groupId) {
            object[] results = this.Invoke("DeleteGroup", new object[] {
                        groupId});
        }
        
        /// <summary>
        /// Four arguments in the order id, type string, record type, action-map flag.
        /// BeginGetSecurityRecord must keep this same order, because both build their arrays by
        /// hand.
        /// </summary>
        [FFIHeaderExtensionAttribute]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/GetSecurityRecord", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetSecurityRecord(int id, string type, int recordType, bool includeActionMap) {
            object[] results = this.Invoke("GetSecurityRecord", new object[] {
                        id,
                        type,
                        recordType,
                        includeActionMap});
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        /// <summary>
        /// Saves a security record node for an owner given by id and type string, sending both
        /// extra headers. It returns the service's bool result unboxed, and that unboxing throws if
        /// the reply holds no value.
        /// </summary>
        [FFIHeaderExtensionAttribute]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("sigHeader")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("annotationHeader")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/SaveSecurityRecord", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool SaveSecurityRecord(int ownerId, string ownerType, System.Xml.XmlNode securityRecord) {
            object[] results = this.Invoke("SaveSecurityRecord", new object[] {
                        ownerId,
                        ownerType,
                        securityRecord});
            return ((bool)(results[0]));
        }
        
        /// <summary>
        /// Reads the action sets for an owner given by id and type string, sending only the login
        /// header.
        /// </summary>
        [FFIHeaderExtensionAttribute]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/GetSystemActionSets", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetSystemActionSets(int ownerId, string ownerType) {
            object[] results = this.Invoke("GetSystemActionSets", new object[] {
                        ownerId,
                        ownerType});
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        /// <summary>
        /// Only the overSecure variant is exposed for the admin password, and it carries signature
        /// and annotation headers. The new password comes before the old one, an order also
        /// followed by SavePassword and BeginChangeAdminPassword.
        /// </summary>
        [FFIHeaderExtensionAttribute]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("sigHeader")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("annotationHeader")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/ChangeAdminPasswordOverSecureC" +
            "onnection", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int ChangeAdminPasswordOverSecureConnection(string newPassword, string oldPassword) {
            // Both password strings go out as plain body arguments in this order. Whatever
            // protection the name suggests depends on the Url and transport, not on this method.
            object[] results = this.Invoke("ChangeAdminPasswordOverSecureConnection", new object[] {
                        newPassword,
                        oldPassword});
            return ((int)(results[0]));
        }
        
        /// <summary>
        /// Sends the user id, new password and old password with only the login header.
        /// SavePasswordOverSecureConnection takes the same arguments but adds signature and
        /// annotation headers.
        /// </summary>
        [FFIHeaderExtensionAttribute]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/SavePassword", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int SavePassword(int userId, string newPassword, string oldPassword) {
            object[] results = this.Invoke("SavePassword", new object[] {
                        userId,
                        newPassword,
                        oldPassword});
            return ((int)(results[0]));
        }
        
        /// <summary>
        /// This is the operation BeginSavePassword actually sends, so the async path always carries
        /// the extra headers, while the sync SavePassword path does not.
        /// </summary>
        [FFIHeaderExtensionAttribute]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("sigHeader")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("annotationHeader")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/SavePasswordOverSecureConnect" +
            "ion", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int SavePasswordOverSecureConnection(int userId, string newPassword, string oldPassword) {
            object[] results = this.Invoke("SavePasswordOverSecureConnection", new object[] {
                        userId,
                        newPassword,
                        oldPassword});
            return ((int)(results[0]));
        }
        
        /// <summary>
        /// The boolean comes before the user id here, the reverse of most methods in this class.
        /// BeginUpdateAccountDisabled keeps the same order.
        /// </summary>
        [FFIHeaderExtensionAttribute]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("sigHeader")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("annotationHeader")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/UpdateAccountDisabled", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int UpdateAccountDisabled(bool accountDisabled, int userId) {
            // Swapping these two entries would still compile, since both are boxed into object,
            // but they would reach the wrong wire parameters.
            object[] results = this.Invoke("UpdateAccountDisabled", new object[] {
                        accountDisabled,
                        userId});
            return ((int)(results[0]));
        }

        /// <summary>
        /// It is the only synchronous operation in the class without FFIHeaderExtensionAttribute,
        /// so whatever that attribute adds to other calls does not apply here. It still sends the
        /// login header. The user id here is a string, unlike the int ids used elsewhere.
        /// </summary>
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/ValidateMVEUserOverSecureCo" +
            "nnection", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int ValidateMVEUserOverSecureConnection(string userId, string username, string password, string failureSignatureReason, string failureAnnotationText)
        {
            // Five strings go out in declaration order, the two failure texts last. All of them
            // are passed through unchanged.
            object[] results = this.Invoke("ValidateMVEUserOverSecureConnection", new object[] {
                        userId,
                        username,
                        password,
                        failureSignatureReason,
                        failureAnnotationText});
            return ((int)(results[0]));
        }
        
        /// <summary>
        /// Sends a username, password and site-director string, and returns the service's bool.
        /// BeginInitiateParenting and EndInitiateParenting offer the same call asynchronously, but
        /// only within the assembly.
        /// </summary>
        [FFIHeaderExtensionAttribute]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/InitiateParenting", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool InitiateParenting(string username, string password, string siteDirector) {
            object[] results = this.Invoke("InitiateParenting", new object[] {
                        username,
                        password,
                        siteDirector});
            return ((bool)(results[0]));
        }
        
        /// <summary>
        /// Mirrors InitiateParenting but names a child host instead of a site director. It has no
        /// async pair in this class.
        /// </summary>
        [FFIHeaderExtensionAttribute]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/InitiateReverseParenting", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool InitiateReverseParenting(string username, string password, string childHostName) {
            object[] results = this.Invoke("InitiateReverseParenting", new object[] {
                        username,
                        password,
                        childHostName});
            return ((bool)(results[0]));
        }
        
        /// <summary>
        /// Sends a host name and returns the reply as a string, cast directly. A null reply comes
        /// back as null rather than throwing, because string is a reference type.
        /// </summary>
        [FFIHeaderExtensionAttribute]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/RefreshSecurityKey", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string RefreshSecurityKey(string hostName) {
            object[] results = this.Invoke("RefreshSecurityKey", new object[] {
                        hostName});
            return ((string)(results[0]));
        }
        
        /// <summary>
        /// The reference, host name and an XML write-request node are sent in that order. The reply
        /// is unboxed to bool.
        /// </summary>
        [FFIHeaderExtensionAttribute]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/InitiateSecurityKeyRefresh", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool InitiateSecurityKeyRefresh(string reference, string hostName, System.Xml.XmlNode writeRequest) {
            object[] results = this.Invoke("InitiateSecurityKeyRefresh", new object[] {
                        reference,
                        hostName,
                        writeRequest});
            return ((bool)(results[0]));
        }
        
        /// <summary>
        /// Five arguments, with the XML write request last. BeginUpdateSiteDirector builds the same
        /// array, so the two must change together.
        /// </summary>
        [FFIHeaderExtensionAttribute]
        [System.Web.Services.Protocols.SoapHeaderAttribute("LoginResult")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://solretra.com/GarvevexIII/WebServices/Security/UpdateSiteDirector", RequestNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", ResponseNamespace="http://solretra.com/GarvevexIII/WebServices/Security/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool UpdateSiteDirector(string reference, string username, string password, string siteDirector, System.Xml.XmlNode writeRequest) {
            object[] results = this.Invoke("UpdateSiteDirector", new object[] {
                        reference,
                        username,
                        password,
                        siteDirector,
                        writeRequest});
            return ((bool)(results[0]));
        }

        /// <summary>
        /// BeginInvoke uses the SOAP attributes of the synchronous GetSecurityRecord, found by this
        /// name string, so the headers sent match that method's: only the login header.
        /// </summary>
        public System.IAsyncResult BeginGetSecurityRecord(int id, string type, int recordType, bool includeActionMap, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetSecurityRecord", new object[] {
                        id,
                        type,
                        recordType,
                        includeActionMap}, callback, asyncState);
        }
        
        /// <summary>
        /// EndInvoke must receive the IAsyncResult from the matching Begin call on this same
        /// instance. It blocks until the reply arrives and rethrows any fault the call raised.
        /// </summary>
        public System.Xml.XmlNode EndGetSecurityRecord(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((System.Xml.XmlNode)(results[0]));
        }

        /// <summary>
        /// Starts GetUserDetail without blocking. The callback receives the IAsyncResult that
        /// EndGetUserDetail needs.
        /// </summary>
        public System.IAsyncResult BeginGetUserDetail(int userId, string optionList, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetUserDetail", new object[] {
                        userId,
                        optionList}, callback, asyncState);
        }
        
        public System.Xml.XmlNode EndGetUserDetail(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((System.Xml.XmlNode)(results[0]));
        }

        /// <summary>
        /// Async form of UpdateTermsAndConditions, with the same argument order of user id then
        /// status.
        /// </summary>
        public System.IAsyncResult BeginUpdateTermsAndConditions(int userId, bool status, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("UpdateTermsAndConditions", new object[] {
                        userId,
                        status}, callback, asyncState);
        }

        public int EndUpdateTermsAndConditions(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((int)(results[0]));
        }

        public System.IAsyncResult BeginGetDormantReport(string reference, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetDormantReport", new object[] {
                        reference}, callback, asyncState);
        }
        
        public System.Xml.XmlNode EndGetDormantReport(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((System.Xml.XmlNode)(results[0]));
        }

        /// <summary>
        /// Starts the GetUsers operation with an empty argument array. The callback and state are
        /// passed straight to BeginInvoke.
        /// </summary>
        public System.IAsyncResult BeginGetUsers(System.AsyncCallback userCallback, object userState) {
            return this.BeginInvoke("GetUsers", new object[0], userCallback, userState);
        }
        
        /// <summary>
        /// Unlike the sync GetUsers, this end method hands the returned node to
        /// XmlCereal.Deserialize for a typed Users result. The node's shape must therefore fit what
        /// that deserializer expects for Users.
        /// </summary>
        public Users EndGetUsers(System.IAsyncResult userContext) {
            object[] results = this.EndInvoke(userContext);
            return Garvevex.XmlCereal.Deserialize<Users>(((System.Xml.XmlNode)(results[0])));
        }

        /// <summary>
        /// Internal, unlike the other Begin methods, so only code in this assembly can start the
        /// async parenting call. The argument order matches the synchronous InitiateParenting.
        /// </summary>
        internal System.IAsyncResult BeginInitiateParenting(string username, string password, string sitedirector, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("InitiateParenting", new object[] {
                        username,
                        password,
                        sitedirector}, callback, asyncState);
        }
        
        internal bool EndInitiateParenting(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((bool)(results[0]));
        }
        
        /// <summary>
        /// Async form of RefreshSecurityKey. EndRefreshSecurityKey casts the reply to string.
        /// </summary>
        public System.IAsyncResult BeginRefreshSecurityKey(string hostName, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("RefreshSecurityKey", new object[] {
                        hostName}, callback, asyncState);
        }
        
        public string EndRefreshSecurityKey(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((string)(results[0]));
        }
        
        /// <summary>
        /// Async form of InitiateSecurityKeyRefresh, with arguments in the order reference, host
        /// name, write request.
        /// </summary>
        public System.IAsyncResult BeginInitiateSecurityKeyRefresh(string reference, string hostName, System.Xml.XmlNode writeRequest, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("InitiateSecurityKeyRefresh", new object[] {
                        reference,
                        hostName,
                        writeRequest}, callback, asyncState);
        }
        
        public bool EndInitiateSecurityKeyRefresh(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((bool)(results[0]));
        }
        
        /// <summary>
        /// Async form of UpdateSiteDirector. All five values are placed in the same order as in the
        /// sync method.
        /// </summary>
        public System.IAsyncResult BeginUpdateSiteDirector(string reference, string username, string password, string siteDirector, System.Xml.XmlNode writeRequest, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("UpdateSiteDirector", new object[] {
                        reference,
                        username,
                        password,
                        siteDirector,
                        writeRequest}, callback, asyncState);
        }
        
        public bool EndUpdateSiteDirector(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((bool)(results[0]));
        }

        /// <summary>
        /// Starts AddUser with the encrypted XML node as its only argument.
        /// </summary>
        public System.IAsyncResult BeginAddUser(System.Xml.XmlNode encryptedData, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("AddUser", new object[] {
                        encryptedData}, callback, asyncState);
        }

        public int EndAddUser(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((int)(results[0]));
        }

        /// <summary>
        /// Despite its name, this sends SaveUserDetailOverSecureConnection, so the signature and
        /// annotation headers go along, and the id given here arrives as that operation's
        /// copyOfUserId.
        /// </summary>
        public System.IAsyncResult BeginSaveUserDetail(int userId, System.Xml.XmlNode userDetail, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("SaveUserDetailOverSecureConnection", new object[] {
                        userId,
                        userDetail}, callback, asyncState);
        }
        
        /// <summary>
        /// Pairs with BeginSaveUserDetail and unboxes the int result of the over-secure operation.
        /// </summary>
        public int EndSaveUserDetail(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((int)(results[0]));
        }
        
        /// <summary>
        /// Starts DeleteUser. Because the name string selects the sync DeleteUser metadata, the
        /// signature and annotation headers are sent too.
        /// </summary>
        public System.IAsyncResult BeginDeleteUser(int userId, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("DeleteUser", new object[] {
                        userId}, callback, asyncState);
        }
        
        /// <summary>
        /// Does nothing but complete the call. It is still needed, because EndInvoke is where a
        /// service fault surfaces as an exception.
        /// </summary>
        public void EndDeleteUser(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }

        /// <summary>
        /// Sends SavePasswordOverSecureConnection, not plain SavePassword, so this async path
        /// always carries the signature and annotation headers.
        /// </summary>
        public System.IAsyncResult BeginSavePassword(int userId, string newPassword, string oldPassword, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("SavePasswordOverSecureConnection", new object[] {
                        userId,
                        newPassword,
                        oldPassword}, callback, asyncState);
        }
        
        public int EndSavePassword(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((int)(results[0]));
        }
        
        /// <summary>
        /// Routes to ChangeAdminPasswordOverSecureConnection, with the new password before the old
        /// one.
        /// </summary>
        public System.IAsyncResult BeginChangeAdminPassword(string newPassword, string oldPassword, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("ChangeAdminPasswordOverSecureConnection", new object[] {
                        newPassword,
                        oldPassword}, callback, asyncState);
        }
        
        public int EndChangeAdminPassword(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((int)(results[0]));
        }

        /// <summary>
        /// The boolean comes before the user id, matching the sync UpdateAccountDisabled.
        /// </summary>
        public System.IAsyncResult BeginUpdateAccountDisabled(bool accountDisabled, int userId, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("UpdateAccountDisabled", new object[] {
                        accountDisabled,
                        userId}, callback, asyncState);
        }
        
        public int EndUpdateAccountDisabled(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((int)(results[0]));
        }
        
        /// <summary>
        /// Role naming on top of the AddGroup operation. roleName, roleDescription, isUserDefined
        /// and roleId fill groupName, groupDescription, userDefined and groupId by position.
        /// </summary>
        public System.IAsyncResult BeginAddRole(string roleName, string roleDescription, bool isUserDefined, int roleId, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("AddGroup", new object[] {
                        roleName,
                        roleDescription,
                        isUserDefined,
                        roleId}, callback, asyncState);
        }
        
        public int EndAddRole(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((int)(results[0]));
        }
        
        /// <summary>
        /// Swaps the order of its own parameters to fit SaveGroupDetail. For example, roleId 7 with
        /// node N is sent as the array {N, 7}, so N becomes groupDetails and 7 becomes
        /// copyOfGroupId.
        /// </summary>
        public System.IAsyncResult BeginSaveRoleDetail(int roleId, System.Xml.XmlNode roleDetail, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("SaveGroupDetail", new object[] {
                        roleDetail, roleId}, callback, asyncState);
        }
        
        public int EndSaveRoleDetail(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((int)(results[0]));
        }
        
        /// <summary>
        /// Sends the DeleteGroup operation with the role id in the group id position, along with
        /// signature and annotation headers.
        /// </summary>
        public System.IAsyncResult BeginDeleteRole(int roleId, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("DeleteGroup", new object[] {
                        roleId}, callback, asyncState);
        }

        /// <summary>
        /// Completes the delete. Skipping this call would leave any fault unobserved.
        /// </summary>
        public void EndDeleteRole(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }
        
        /// <summary>
        /// Async form of SaveSecurityRecord, sending owner id, owner type and record node in that
        /// order with both extra headers.
        /// </summary>
        public System.IAsyncResult BeginSaveSecurityRecord(int ownerId, string ownerType, System.Xml.XmlNode securityRecord, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("SaveSecurityRecord", new object[] {
                        ownerId,
                        ownerType,
                        securityRecord}, callback, asyncState);
        }
        
        /// <summary>
        /// Unboxes the bool reply, and throws if the service sends back no value.
        /// </summary>
        public bool EndSaveSecurityRecord(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((bool)(results[0]));
        }
    }
}
