using System;
using System.Xml;

namespace SolreTra.GarvevexIII.Security
{
    /// <summary>
    /// Secure wrapper class for the AdministrationService webservice.
    /// This class is used for account, group, and role management as well as password management.
    /// </summary>
    public sealed class SecureAdminService : SecureWebServiceProtocol, SolreTra.GarvevexIII.WebServices.Interfaces.IAsyncAdministrationService
    {
        /// <summary>
        /// Typed view of proxyClass. It is readonly and set in the one constructor the others chain
        /// to, so every call below goes through that single proxy.
        /// </summary>
        readonly WebReferences.AdministrationService admin;

        /// <summary>
        /// Constructor for SecureAdminService. Initializes the wrapper and authenticates the user.
        /// </summary>
        public SecureAdminService()
            : this(string.Empty, SolreTra.Garvevex.UrlSettings.Instance.SiteDirectorPort)
        {
        }

        /// <summary>
        /// Constructor for SecureAdminService. Initializes the wrapper and authenticates the user.
        /// </summary>
        public SecureAdminService(string targetHost, int targetPort, bool isSctUrl)
            : base(new WebReferences.AdministrationService())
        {
            // The other two constructors chain here. The parameterless one passes an empty host
            // and the site director port from UrlSettings, and the two-argument one passes
            // isSctUrl as false.
            this.Hostname = targetHost;
            this.Port = targetPort;
            this.IsSctUrl = isSctUrl;
            // Caches proxyClass as an AdministrationService for the calls below. The base
            // constructor was handed a new AdministrationService just above.
            admin = (WebReferences.AdministrationService)proxyClass;
        }

        /// <summary>
        /// Constructor for SecureAdminService. Initializes the wrapper and authenticates the user.
        /// </summary>
        public SecureAdminService(string targetHost, int targetPort)
            : this(targetHost, targetPort, false)
        { }

        #region Properties

        /// <summary>
        /// Annotation information passed up by ViewBuilder for authentication and auditing.
        /// </summary>
        public GarvevexIII.Annotation AnnotationHeader
        {
            // Both accessors go straight to the proxy's AnnotationHeader. The wrapper keeps no
            // copy, so this getter returns whatever the proxy currently holds.
            get
            {
                return ((WebReferences.AdministrationService)proxyClass).AnnotationHeader;
            }
            set
            {
                ((WebReferences.AdministrationService)proxyClass).AnnotationHeader = value;
            }
        }

        /// <summary>
        /// GarvevexIII.AuditTrails.Signature object. Contains user credentials and authentication information.
        /// </summary>
        public GarvevexIII.AuditTrails.Signature Signature
        {
            // Same pass-through as AnnotationHeader, but backed by the proxy member
            // SignatureHeader.
            get
            {
                return ((WebReferences.AdministrationService)proxyClass).SignatureHeader;
            }
            set
            {
                ((WebReferences.AdministrationService)proxyClass).SignatureHeader = value;
            }
        }

        #endregion Properties

        #region Functions

        /// <summary>
        /// Adds a user via a Garvevex AdministrationService web service call.
        /// </summary>
        /// <param name="encryptedData">Encrypted XML containing user information.</param>
        /// <returns>eUserError.</returns>
        public int AddUser(XmlNode encryptedData)
        {
            // AddSoapHeader must run before the proxy call, because the request is sent inside
            // admin.AddUser and headers added afterwards would miss it. Every wrapper below that
            // calls it keeps the same order.
            AddSoapHeader();
            return admin.AddUser(encryptedData);
        }

        /// <summary>
        /// Saves the user detail.
        /// </summary>
        /// <param name="copyOfUserId">The copy of user id.</param>
        /// <param name="userDetails">The user details.</param>
        /// <returns></returns>
        public int SaveUserDetail(int copyOfUserId, XmlNode userDetails)
        {
            AddSoapHeader();
            // The id comes first here, while SaveGroupDetail takes its id second. Keep each call
            // matching its proxy signature.
            return admin.SaveUserDetail(copyOfUserId, userDetails);
        }

        /// <summary>
        /// Saves the user detail over a secure connection.
        /// </summary>
        /// <param name="copyOfUserId">The copy of user id.</param>
        /// <param name="userDetails">The user details.</param>
        /// <returns></returns>
        public int SaveUserDetailOverSecureConnection(int copyOfUserId, XmlNode userDetails)
        {
            AddSoapHeader();
            // Same arguments and order as SaveUserDetail; only the service method differs.
            return admin.SaveUserDetailOverSecureConnection(copyOfUserId, userDetails);
        }

        /// <summary>
        /// Saves the group detail.
        /// </summary>
        /// <param name="groupDetails">The group details.</param>
        /// <param name="copyOfGroupId">The copy of group id.</param>
        /// <returns></returns>
        public int SaveGroupDetail(XmlNode groupDetails, int copyOfGroupId)
        {
            AddSoapHeader();
            // The order is details then id, the reverse of SaveUserDetail.
            return admin.SaveGroupDetail(groupDetails, copyOfGroupId);
        }

        /// <summary>
        /// Saves the object view detail.
        /// </summary>
        /// <param name="objectViewDetail">The object view detail.</param>
        /// <returns></returns>
        public XmlNode SaveObjectViewDetail(XmlNode objectViewDetail)
        {
            AddSoapHeader();
            return admin.SaveObjectViewDetail(objectViewDetail);
        }

        /// <summary>
        /// Adds the group.
        /// </summary>
        /// <param name="groupName">Name of the group.</param>
        /// <param name="groupDescription">The group description.</param>
        /// <param name="userDefined">if set to <c>true</c> [user defined].</param>
        /// <param name="groupId">The group id.</param>
        public int AddGroup(string groupName, string groupDescription, bool userDefined, int groupId)
        {
            AddSoapHeader();
            return admin.AddGroup(groupName,groupDescription,userDefined, groupId);
        }

        /// <summary>
        /// Gets the users.
        /// </summary>
        /// <returns>Xml of all users.</returns>
        public XmlNode GetUsers()
        {
            AddSoapHeader();
            return admin.GetUsers();
        }

        /// <summary>
        /// Gets all users.
        /// </summary>
        /// <returns>Xml of all users.</returns>
        public XmlNode GetAllUsers()
        {
            AddSoapHeader();
            return admin.GetAllUsers();
        }
        
        /// <summary>
        /// Gets the user detail.
        /// </summary>
        /// <param name="userId">The user id.</param>
        /// <param name="optionList">The option list.</param>
        /// <returns></returns>
        public XmlNode GetUserDetail(int userId, string optionList)
        {
            AddSoapHeader();
            // optionList is forwarded as one string; nothing here parses or checks it.
            return admin.GetUserDetail(userId, optionList);
        }

        /// <summary>
        /// Updates the terms and conditions.
        /// </summary>
        /// <param name="userId">The user id.</param>
        /// <param name="status">if set to <c>true</c> [status].</param>
        /// <returns>eOperationResults</returns>
        public int UpdateTermsAndConditions(int userId, bool status)
        {
            AddSoapHeader();
            return admin.UpdateTermsAndConditions(userId,status);
        }

        /// <summary>
        /// Gets the type of the access.
        /// </summary>
        /// <param name="userId">The user id.</param>
        /// <returns>Current access type of user.</returns>
        public int GetAccessType(int userId)
        {
            AddSoapHeader();
            return admin.GetAccessType(userId);
        }

        /// <summary>
        /// Gets the object view detail.
        /// </summary>
        /// <param name="classId">The class id.</param>
        /// <param name="classVersion">The class version.</param>
        /// <param name="uniqueId">The unique id.</param>
        /// <returns>Object View information.</returns>
        public XmlNode GetObjectViewDetail(int classId, string classVersion, string uniqueId)
        {
            AddSoapHeader();
            return admin.GetObjectViewDetail(classId, classVersion, uniqueId);
        }

        /// <summary>
        /// Gets the admin nav views.
        /// </summary>
        /// <param name="reference">The reference.</param>
        /// <param name="getAssigned">if set to <c>true</c> [get assigned].</param>
        /// <returns>Xml for the admin views.</returns>
        public XmlNode GetAdminNavViews(string reference, bool getAssigned)
        {
            AddSoapHeader();
            return admin.GetAdminNavViews(reference,getAssigned);
        }

        /// <summary>
        /// Gets the groups.
        /// </summary>
        /// <returns>Xml for the groups.</returns>
        public XmlNode GetGroups()
        {
            AddSoapHeader();
            return admin.GetGroups();
        }

        /// <summary>
        /// Gets the groups for user.
        /// </summary>
        /// <param name="userID">The user ID.</param>
        /// <returns>Xml for the users groups.</returns>
        public XmlNode GetGroupsForUser(int userID)
        {
            AddSoapHeader();
            return admin.GetGroupsForUser(userID);
        }

        /// <summary>
        /// Gets the group detail.
        /// </summary>
        /// <param name="groupId">The group id.</param>
        /// <returns>Xml for the groups.</returns>
        public XmlNode GetGroupDetail(int groupId)
        {
            AddSoapHeader();
            return admin.GetGroupDetail(groupId);
        }

        /// <summary>
        /// Deletes the user.
        /// </summary>
        /// <param name="userId">The user id.</param>
        public void DeleteUser(int userId)
        {
            AddSoapHeader();
            // DeleteUser returns nothing, so a failure can only surface as an exception thrown by
            // the proxy call.
            admin.DeleteUser(userId);
        }

        /// <summary>
        /// Deletes the group.
        /// </summary>
        /// <param name="groupId">The group id.</param>
        public void DeleteGroup(int groupId)
        {
            AddSoapHeader();
            // Same as DeleteUser: no result value, so failures arrive only as exceptions.
            admin.DeleteGroup(groupId);
        }

        /// <summary>
        /// Gets the security record.
        /// </summary>
        /// <param name="id">The id.</param>
        /// <param name="type">The type.</param>
        /// <param name="recordType">Type of the record.</param>
        /// <param name="includeActionMap">if set to <c>true</c> [include action map].</param>
        /// <returns>Xml for the Meta Data</returns>
        public XmlNode GetSecurityRecord(int id, string type, int recordType, bool includeActionMap)
        {
            AddSoapHeader();
            return admin.GetSecurityRecord(id, type, recordType, includeActionMap);
        }

        /// <summary>
        /// Saves the security record.
        /// </summary>
        /// <param name="ownerId">The owner id.</param>
        /// <param name="ownerType">Type of the owner.</param>
        /// <param name="securityRecord">The security record.</param>
        /// <returns>Success or failure for save.</returns>
        public bool SaveSecurityRecord(int ownerId, string ownerType, XmlNode securityRecord)
        {
            AddSoapHeader();
            // The bool comes straight from the service; no check or retry is done here.
            return admin.SaveSecurityRecord(ownerId, ownerType, securityRecord);
        }

        /// <summary>
        /// GetSystemActionSets
        /// </summary>
        /// <returns></returns>
        public XmlNode GetSystemActionSets(int ownerId, string ownerType)
        {
            AddSoapHeader();
            return admin.GetSystemActionSets(ownerId, ownerType);
        }

        /// <summary>
        /// Changes the admin password over secure connection.
        /// </summary>
        /// <param name="oldPw">The old pw.</param>
        /// <param name="newPw">The new pw.</param>
        /// <returns></returns>
        public int ChangeAdminPasswordOverSecureConnection(String newPw, string oldPw)
        {
            AddSoapHeader();
            // The argument order is newPw then oldPw, not the order the parameter docs list. Both
            // are strings, so a swapped call still compiles.
            return admin.ChangeAdminPasswordOverSecureConnection(newPw, oldPw);
        }

        /// <summary>
        /// Sets the password for the particular user
        /// </summary>
        /// <param name="userId">The user id.</param>
        /// <param name="newPassword">The new password.</param>
        /// <param name="oldPassword">The old password.</param>
        /// <returns></returns>
        public int SavePassword(int userId, string newPassword, string oldPassword)
        {
            AddSoapHeader();
            // Order is userId, newPassword, oldPassword. Swapping the two strings still compiles,
            // so check call sites against this order.
            return admin.SavePassword(userId, newPassword, oldPassword);
        }

        /// <summary>
        /// Saves the password over secure connection.
        /// </summary>
        /// <param name="userId">The user id.</param>
        /// <param name="newPassword">The new password.</param>
        /// <param name="oldPassword">The old password.</param>
        /// <returns>Result of save</returns>
        public int SavePasswordOverSecureConnection(int userId, string newPassword, string oldPassword)
        {
            AddSoapHeader();
            return admin.SavePasswordOverSecureConnection(userId, newPassword, oldPassword);
        }

        /// <summary>
        /// Updates the account disabled
        /// </summary>
        /// <param name="accountDisabled">if set to <c>true</c> [account disabled].</param>
        /// <param name="userId">The user id.</param>
        public int UpdateAccountDisabled(bool accountDisabled, int userId)
        {
            AddSoapHeader();
            // The flag comes before the id here, the reverse of UpdateTermsAndConditions.
            return admin.UpdateAccountDisabled(accountDisabled, userId);
        }

        /// <summary>
        /// Forwards the credentials together with the two failure strings, and returns the
        /// service's int result unchanged.
        /// </summary>
        public int ValidateMVEUserOverSecureConnection(string userId, string username, string password, string failureSignatureReason, string failureAnnotationText)
        {
            AddSoapHeader();
            return admin.ValidateMVEUserOverSecureConnection(userId, username, password, failureSignatureReason, failureAnnotationText);
        }

        /// <summary>
        /// Initiates Parenting between two MNS Directors. Only one black should be initiated, then parenting is established between the two directors.
        /// </summary>
        /// <param name="username">Login User Name</param>
        /// <param name="password">Login  Password</param>
        /// <param name="sitedirector">Domain Name or IP Address of the Director this director is attempting to parent with.</param>
        /// <returns>Returns True if successful communication occured with both directors.</returns>
        public bool InitiateParenting(string username, string password, string sitedirector)
        {
            // This call does not go through AddSoapHeader. The login credentials travel as the
            // username and password arguments instead.
            return admin.InitiateParenting(username, password, sitedirector);
        }
        /// <summary>
        /// Initiates Reverse Parenting between two MNS Directors. Only one black should be initiated, then parenting is established between the two directors.
        /// Reverse Parenting allows the Child director to be used where parent is inaccessible due to firewalls.
        /// Only call this from the child Director!
        /// </summary>
        /// <param name="username">Login User Name</param>
        /// <param name="password">Login  Password</param>
        /// <param name="childHostName">The child hostname.</param>
        /// <returns>Returns True if successful communication occured with parent Directors.</returns>
        public bool InitiateReverseParenting(string username, string password, string childHostName)
        {
            // Also skips AddSoapHeader; credentials are passed as arguments, as in
            // InitiateParenting.
            return admin.InitiateReverseParenting(username, password, childHostName);
        }

        /// <summary>
        /// Creates a new security key for the specified director.
        /// </summary>
        /// <param name="hostName">Hostname of the Director</param>
        /// <returns>Returns the new key if successful.</returns>
        public string RefreshSecurityKey(string hostName)
        {
            // Sent without AddSoapHeader, unlike the account calls. The key string the service
            // returns is passed back as is.
            return admin.RefreshSecurityKey(hostName);
        }

        /// <summary>
        /// Initials the security key refresh.
        /// </summary>
        /// <param name="reference">The reference.</param>
        /// <param name="hostName">Name of the host.</param>
        /// <param name="writeRequest">The write request.</param>
        /// <returns></returns>
        public bool InitiateSecurityKeyRefresh(string reference, string hostName, XmlNode writeRequest)
        {
            // Also sent without AddSoapHeader. writeRequest is forwarded as an XmlNode without
            // inspection.
            return admin.InitiateSecurityKeyRefresh(reference, hostName, writeRequest);
        }

        /// <summary>
        /// Called at a directors to update the site director that it is parented under.
        /// </summary>
        /// <param name="reference">Database object Reference.</param>
        /// <param name="username">Username of site director to connect to.</param>
        /// <param name="password">Password for site director.</param>
        /// <param name="siteDirector">New site director.</param>
        /// <param name="writeRequest">Fex WriteRequest XmlNode containing parent parenting requests.</param>
        /// <returns>True for successful initiation.</returns>
        public bool UpdateSiteDirector(string reference, string username, string password, string siteDirector, XmlNode writeRequest)
        {
            // No AddSoapHeader here. The site director username and password go as arguments,
            // alongside the writeRequest node.
            return admin.UpdateSiteDirector(reference, username, password, siteDirector, writeRequest);
        }
        #endregion Functions

        #region IAsyncAdministrationService Members
        /// <summary>
        /// Begins the get security record.
        /// </summary>
        /// <param name="id">The id.</param>
        /// <param name="type">The type.</param>
        /// <param name="recordType">Type of the record.</param>
        /// <param name="includeActionMap">if set to <c>true</c> [include action map].</param>
        /// <param name="callback">The callback.</param>
        /// <param name="asyncState">The async state.</param>
        /// <returns></returns>
        public IAsyncResult BeginGetSecurityRecord(int id, string type, int recordType, bool includeActionMap, AsyncCallback callback, object asyncState)
        {
            // Headers are added in Begin because the Begin call issues the request. The matching
            // End adds none, since it only collects the reply.
            AddSoapHeader();
            return admin.BeginGetSecurityRecord(id, type, recordType, includeActionMap, callback, asyncState);
        }
        /// <summary>
        /// End.
        /// </summary>
        /// <param name="asyncResult">Async Result/</param>
        /// <returns>XmlNode</returns>
        public XmlNode EndGetSecurityRecord(IAsyncResult asyncResult)
        {
            // Give it the IAsyncResult returned by BeginGetSecurityRecord on this same instance;
            // the proxy matches the reply to that request.
            return admin.EndGetSecurityRecord(asyncResult);
        }

        /// <summary>
        /// Gets the user detail.
        /// </summary>
        /// <param name="userId">The user id.</param>
        /// <param name="optionList">The option list.</param>
        /// <param name="callback">The callback.</param>
        /// <param name="asyncState">The async state.</param>
        /// <returns></returns>
        public IAsyncResult BeginGetUserDetail(int userId, string optionList, AsyncCallback callback, object asyncState)
        {
            AddSoapHeader();
            return admin.BeginGetUserDetail(userId, optionList, callback, asyncState);
        }

        /// <summary>
        /// Gets the user detail.
        /// </summary>
        /// <param name="asyncResult">The async result.</param>
        /// <returns></returns>
        public XmlNode EndGetUserDetail(IAsyncResult asyncResult)
        {
            // Pair only with the IAsyncResult from BeginGetUserDetail on this instance.
            return admin.EndGetUserDetail(asyncResult);
        }

        /// <summary>
        /// Updates the terms and conditions.
        /// </summary>
        /// <param name="userId">The user id.</param>
        /// <param name="status">if set to <c>true</c> [status].</param>
        /// <param name="callback">The callback.</param>
        /// <param name="asyncState">The async state.</param>
        /// <returns></returns>
        public IAsyncResult BeginUpdateTermsAndConditions(int userId, bool status, AsyncCallback callback, object asyncState)
        {
            AddSoapHeader();
            return admin.BeginUpdateTermsAndConditions(userId, status, callback, asyncState);
        }

        /// <summary>
        /// Ends the update terms and conditions.
        /// </summary>
        /// <param name="asyncResult">The async result.</param>
        /// <returns></returns>
        public int EndUpdateTermsAndConditions(IAsyncResult asyncResult)
        {
            return admin.EndUpdateTermsAndConditions(asyncResult);
        }

        /// <summary>
        /// Begins the get users.
        /// </summary>
        /// <param name="userCallback">The user callback.</param>
        /// <param name="userState">State of the user.</param>
        /// <returns></returns>
        public IAsyncResult BeginGetUsers(AsyncCallback userCallback, object userState)
        {
            AddSoapHeader();
            return admin.BeginGetUsers(userCallback, userState);
        }

        /// <summary>
        /// Ends the get users.
        /// </summary>
        /// <param name="asyncResult">The async result.</param>
        /// <returns></returns>
        public Users EndGetUsers(IAsyncResult asyncResult)
        {
            // The async form returns a typed Users object, not the XmlNode that GetUsers returns.
            // Switching between the two changes what callers receive.
            return admin.EndGetUsers(asyncResult);
        }

        /// <summary>
        /// Initiates Parenting between two MNS Directors. Only one black should be initiated, then parenting is established between the two directors.
        /// </summary>
        /// <param name="username">Login User Name</param>
        /// <param name="password">Login  Password</param>
        /// <param name="sitedirector">Domain Name or IP Address of the Director this director is attempting to parent with.</param>
        /// <param name="callback">The callback.</param>
        /// <param name="asyncState">The async state.</param>
        /// <returns></returns>
        public IAsyncResult BeginInitiateParenting(string username, string password, string sitedirector, AsyncCallback callback, object asyncState)
        {
            // Matches InitiateParenting: no AddSoapHeader, and the credentials are passed as
            // arguments.
            return admin.BeginInitiateParenting(username, password, sitedirector, callback, asyncState);
        }

        /// <summary>
        /// Ends the initiate parenting.
        /// </summary>
        /// <param name="asyncResult">The async result.</param>
        /// <returns></returns>
        public bool EndInitiateParenting(IAsyncResult asyncResult)
        {
            return admin.EndInitiateParenting(asyncResult);
        }

        /// <summary>
        /// Initials the security key refresh.
        /// </summary>
        /// <param name="reference">The reference.</param>
        /// <param name="hostName">Name of the host.</param>
        /// <param name="writeRequest">The write request.</param>
        /// <param name="callback">The callback.</param>
        /// <param name="asyncState">The async state.</param>
        /// <returns></returns>
        public IAsyncResult BeginInitiateSecurityKeyRefresh(string reference, string hostName, XmlNode writeRequest, AsyncCallback callback, object asyncState)
        {
            // Like its synchronous counterpart, this Begin call skips AddSoapHeader.
            return admin.BeginInitiateSecurityKeyRefresh(reference, hostName, writeRequest, callback, asyncState);
        }

        /// <summary>
        /// Begins the refresh security key.
        /// </summary>
        /// <param name="hostName">Name of the host.</param>
        /// <param name="callback">The callback.</param>
        /// <param name="asyncState">State of the async.</param>
        /// <returns></returns>
        public IAsyncResult BeginRefreshSecurityKey(string hostName, AsyncCallback callback, object asyncState)
        {
            // Skips AddSoapHeader, as RefreshSecurityKey does.
            return admin.BeginRefreshSecurityKey(hostName, callback, asyncState);
        }

        /// <summary>
        /// Ends the initiate security key refresh.
        /// </summary>
        /// <param name="asyncResult">The async result.</param>
        /// <returns></returns>
        public bool EndInitiateSecurityKeyRefresh(IAsyncResult asyncResult)
        {
            return admin.EndInitiateSecurityKeyRefresh(asyncResult);
        }

        /// <summary>
        /// Ends the refresh security key.
        /// </summary>
        /// <param name="asyncResult">The async result.</param>
        /// <returns></returns>
        public string EndRefreshSecurityKey(IAsyncResult asyncResult)
        {
            return admin.EndRefreshSecurityKey(asyncResult);
        }

        /// <summary>
        /// Begins the update site director.
        /// </summary>
        /// <param name="reference">The reference.</param>
        /// <param name="username">The username.</param>
        /// <param name="password">The password.</param>
        /// <param name="siteDirector">The site director.</param>
        /// <param name="writeRequest">The write request.</param>
        /// <param name="callback">The callback.</param>
        /// <param name="asyncState">State of the async.</param>
        /// <returns></returns>
        public IAsyncResult BeginUpdateSiteDirector(string reference, string username, string password, string siteDirector, XmlNode writeRequest, AsyncCallback callback, object asyncState)
        {
            // Skips AddSoapHeader, as UpdateSiteDirector does. The credentials are passed as
            // arguments.
            return admin.BeginUpdateSiteDirector(reference, username, password, siteDirector, writeRequest, callback, asyncState);
        }

        /// <summary>
        /// Ends the update site director.
        /// </summary>
        /// <param name="asyncResult">The async result.</param>
        /// <returns></returns>
        public bool EndUpdateSiteDirector(IAsyncResult asyncResult)
        {
            return admin.EndUpdateSiteDirector(asyncResult);
        }
        /// <summary>
        /// Begins the add user.
        /// </summary>
        /// <param name="encryptedData">The encrypted data.</param>
        /// <param name="callback">The callback.</param>
        /// <param name="asyncState">State of the async.</param>
        /// <returns></returns>
        public IAsyncResult BeginAddUser(XmlNode encryptedData, AsyncCallback callback, object asyncState)
        {
            AddSoapHeader();
            return admin.BeginAddUser(encryptedData, callback, asyncState);
        }
        /// <summary>
        /// Ends the add user.
        /// </summary>
        /// <param name="asyncResult">The async result.</param>
        /// <returns></returns>
        public int EndAddUser(IAsyncResult asyncResult)
        {
            return admin.EndAddUser(asyncResult);
        }

        /// <summary>
        /// Begins the save user detail.
        /// </summary>
        /// <param name="userId">The user id.</param>
        /// <param name="userDetail">The user detail.</param>
        /// <param name="callback">The callback.</param>
        /// <param name="asyncState">State of the async.</param>
        /// <returns></returns>
        public IAsyncResult BeginSaveUserDetail(int userId, XmlNode userDetail, AsyncCallback callback, object asyncState)
        {
            AddSoapHeader();
            return admin.BeginSaveUserDetail(userId, userDetail, callback, asyncState);
        }
        /// <summary>
        /// Ends the save user detail.
        /// </summary>
        /// <param name="asyncResult">The async result.</param>
        /// <returns></returns>
        public int EndSaveUserDetail(IAsyncResult asyncResult)
        {
            return admin.EndSaveUserDetail(asyncResult);
        }

        /// <summary>
        /// Begins the delete user.
        /// </summary>
        /// <param name="userId">The user id.</param>
        /// <param name="callback">The callback.</param>
        /// <param name="asyncState">State of the async.</param>
        /// <returns></returns>
        public IAsyncResult BeginDeleteUser(int userId, AsyncCallback callback, object asyncState)
        {
            AddSoapHeader();
            return admin.BeginDeleteUser(userId, callback, asyncState);
        }
        /// <summary>
        /// Ends the delete user.
        /// </summary>
        /// <param name="asyncResult">The async result.</param>
        public void EndDeleteUser(IAsyncResult asyncResult)
        {
            // No result value, so a failed delete shows up only as an exception from this End
            // call.
            admin.EndDeleteUser(asyncResult);
        }

        /// <summary>
        /// Begins the save password.
        /// </summary>
        /// <param name="userId">The user id.</param>
        /// <param name="newPassword">The new password.</param>
        /// <param name="oldPassword">The old password.</param>
        /// <param name="callback">The callback.</param>
        /// <param name="asyncState">State of the async.</param>
        /// <returns></returns>
        public IAsyncResult BeginSavePassword(int userId, string newPassword, string oldPassword, AsyncCallback callback, object asyncState)
        {
            AddSoapHeader();
            return admin.BeginSavePassword(userId, newPassword, oldPassword, callback, asyncState);
        }
        /// <summary>
        /// Ends the save password.
        /// </summary>
        /// <param name="asyncResult">The async result.</param>
        /// <returns></returns>
        public int EndSavePassword(IAsyncResult asyncResult)
        {
            return admin.EndSavePassword(asyncResult);
        }
        /// <summary>
        /// Begins the change admin password.
        /// </summary>
        /// <param name="newPassword">The new password.</param>
        /// <param name="oldPassword">The old password.</param>
        /// <param name="callback">The callback.</param>
        /// <param name="asyncState">State of the async.</param>
        /// <returns></returns>
        public IAsyncResult BeginChangeAdminPassword(string newPassword, string oldPassword, AsyncCallback callback, object asyncState)
        {
            AddSoapHeader();
            // Calls the service's ChangeAdminPassword, not the OverSecureConnection method the
            // synchronous wrapper uses. The argument order is still new then old.
            return admin.BeginChangeAdminPassword(newPassword, oldPassword, callback, asyncState);
        }
        /// <summary>
        /// Ends the change admin password.
        /// </summary>
        /// <param name="asyncResult">The async result.</param>
        /// <returns></returns>
        public int EndChangeAdminPassword(IAsyncResult asyncResult)
        {
            return admin.EndChangeAdminPassword(asyncResult);
        }

        /// <summary>
        /// Begins the update account disabled.
        /// </summary>
        /// <param name="accountDisabled">if set to <c>true</c> [account disabled].</param>
        /// <param name="userId">The user id.</param>
        /// <param name="callback">The callback.</param>
        /// <param name="asyncState">State of the async.</param>
        /// <returns></returns>
        public IAsyncResult BeginUpdateAccountDisabled(bool accountDisabled, int userId, AsyncCallback callback, object asyncState)
        {
            AddSoapHeader();
            // Flag first, then id, as in UpdateAccountDisabled.
            return admin.BeginUpdateAccountDisabled(accountDisabled, userId, callback, asyncState);
        }

        /// <summary>
        /// Completes BeginUpdateAccountDisabled and returns the service's int result unchanged.
        /// </summary>
        public int EndUpdateAccountDisabled(IAsyncResult asyncResult)
        {
            return admin.EndUpdateAccountDisabled(asyncResult);
        }
        /// <summary>
        /// Begins the add role.
        /// </summary>
        /// <param name="roleName">Name of the role.</param>
        /// <param name="roleDescription">The role description.</param>
        /// <param name="isUserDefined">if set to <c>true</c> [is user defined].</param>
        /// <param name="roleId">The role id.</param>
        /// <param name="callback">The callback.</param>
        /// <param name="asyncState">State of the async.</param>
        /// <returns></returns>
        public IAsyncResult BeginAddRole(string roleName, string roleDescription, bool isUserDefined, int roleId, AsyncCallback callback, object asyncState)
        {
            AddSoapHeader();
            // roleId and isUserDefined are forwarded as given; this wrapper assigns no ids.
            return admin.BeginAddRole(roleName, roleDescription, isUserDefined, roleId, callback, asyncState);
        }
        /// <summary>
        /// Ends the add role.
        /// </summary>
        /// <param name="asyncResult">The async result.</param>
        /// <returns></returns>
        public int EndAddRole(IAsyncResult asyncResult)
        {
            return admin.EndAddRole(asyncResult);
        }
        /// <summary>
        /// Begins the save role detail.
        /// </summary>
        /// <param name="roleId">The role id.</param>
        /// <param name="roleDetail">The role detail.</param>
        /// <param name="callback">The callback.</param>
        /// <param name="asyncState">State of the async.</param>
        /// <returns></returns>
        public IAsyncResult BeginSaveRoleDetail(int roleId, XmlNode roleDetail, AsyncCallback callback, object asyncState)
        {
            AddSoapHeader();
            return admin.BeginSaveRoleDetail(roleId, roleDetail, callback, asyncState);
        }
        /// <summary>
        /// Ends the save role detail.
        /// </summary>
        /// <param name="asyncResult">The async result.</param>
        /// <returns></returns>
        public int EndSaveRoleDetail(IAsyncResult asyncResult)
        {
            return admin.EndSaveRoleDetail(asyncResult);
        }

        /// <summary>
        /// Begins the delete role.
        /// </summary>
        /// <param name="roleId">The role id.</param>
        /// <param name="callback">The callback.</param>
        /// <param name="asyncState">State of the async.</param>
        /// <returns></returns>
        public IAsyncResult BeginDeleteRole(int roleId, AsyncCallback callback, object asyncState)
        {
            AddSoapHeader();
            return admin.BeginDeleteRole(roleId, callback, asyncState);
        }
        /// <summary>
        /// Ends the delete role.
        /// </summary>
        /// <param name="asyncResult">The async result.</param>
        public void EndDeleteRole(IAsyncResult asyncResult)
        {
            // No result value; a failed delete surfaces only as an exception here.
            admin.EndDeleteRole(asyncResult);
        }
        /// <summary>
        /// Begins the save security record.
        /// </summary>
        /// <param name="ownerId">The owner id.</param>
        /// <param name="ownerType">Type of the owner.</param>
        /// <param name="securityRecord">The security record.</param>
        /// <param name="callback">The callback.</param>
        /// <param name="asyncState">State of the async.</param>
        /// <returns></returns>
        public IAsyncResult BeginSaveSecurityRecord(int ownerId, string ownerType, XmlNode securityRecord, AsyncCallback callback, object asyncState)
        {
            AddSoapHeader();
            return admin.BeginSaveSecurityRecord(ownerId, ownerType, securityRecord, callback, asyncState);
        }
        /// <summary>
        /// Ends the save security record.
        /// </summary>
        /// <param name="asyncResult">The async result.</param>
        /// <returns></returns>
        public bool EndSaveSecurityRecord(IAsyncResult asyncResult)
        {
            return admin.EndSaveSecurityRecord(asyncResult);
        }
        #endregion IAsyncAdministrationService Members
    }
}
