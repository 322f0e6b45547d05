using System;
using System.Xml;
using SolreTra.Garvevex;
using SolreTra.GarvevexIII.WebReferences;
using SolreTra.GarvevexIII.WebServices.Interfaces;

namespace SolreTra.GarvevexIII.Security
{
	/// <summary>
	/// This class provides security authentication methods to the standard LoginService.
	/// </summary>
	public sealed class SecureLoginService : SecureWebServiceProtocol, IAsyncSecureLoginService, IAsyncLoginService
	{
	    /// <summary>
	    /// Typed view of proxyClass, assigned once in the four-argument constructor that every
	    /// other constructor chains into.
	    /// </summary>
	    private readonly LoginService loginService;

		/// <summary>
		/// Default constructor
		/// This constructor defaults all arguments to the default values implied in the STL file of the
		/// web service
		/// </summary>
		public SecureLoginService() : this( String.Empty, UrlSettings.Instance.SiteDirectorPort) {}

        /// <summary>
        /// Constructor
        /// Used to create a new loginservice webservice C# object representing the .NET class
        /// associated with the Web Service
        /// </summary>
        /// <param name="targetHost">host name of the web server a user is trying to connect to</param>
        /// <param name="targetPort">port on the web server used for the communication protocol</param>
        public SecureLoginService(string targetHost, int targetPort)
            : this(targetHost, targetPort, false)
        {
        }

        /// <summary>
        /// Constructor
        /// Used to create a new loginservice webservice C# object representing the .NET class
        /// associated with the Web Service
        /// </summary>
        /// <param name="targetHost">host name of the web server a user is trying to connect to</param>
        /// <param name="targetPort">port on the web server used for the communication protocol</param>
        /// <param name="isSctUrl">flag to indicate whether the connection is for an SCT web service</param>
        /// <param name="clientIPAddress">IP address of the client making the request</param>
        public SecureLoginService(string targetHost, int targetPort, bool isSctUrl, System.String clientIPAddress) :
            base(new LoginService())
        {
            // Connection settings go through the base class properties. The proxy itself only
            // receives the client IP address.
            this.Hostname = targetHost;
            this.Port = targetPort;
            this.IsSctUrl = isSctUrl;
            // proxyClass already holds the new LoginService from the base constructor. The
            // three-argument overload passes an empty string here, never null.
            this.proxyClass.ClientIPAddress = clientIPAddress;

            // The cast always succeeds because the base constructor received a new LoginService.
            this.loginService = (LoginService) this.proxyClass;
        }

        /// <summary>
        /// Constructor
        /// Used to create a new loginservice webservice C# object representing the .NET class
        /// associated with the Web Service
        /// </summary>
        /// <param name="targetHost">host name of the web server a user is trying to connect to</param>
        /// <param name="targetPort">port on the web server used for the communication protocol</param>
        /// <param name="isSctUrl">flag to indicate whether the connection is for an SCT web service</param>
        public SecureLoginService(string targetHost, int targetPort, bool isSctUrl) : this(targetHost, targetPort, isSctUrl, "") {}

        /// <summary>
        /// Invokes the net SoapClient method "GetPublicKey".
        /// This method returns an AsyncResult object that is used to obtain the public key in the form of an xml node.
        /// </summary>
        /// <param name="callback">Is the AsyncCallback delegate that is called when the GetPublicKey operation is completed. If this parameter is a null reference, the delegate is not invoked. </param>
        /// <param name="asyncState">Is a user-defined object that qualifies or contains information about an asynchronous operation.</param>
        /// <returns>AsycResult Object (System.IAsyncResult)</returns>
        public IAsyncResult BeginGetPublicKey(System.AsyncCallback callback, object asyncState)
        {
            // Several calls are forwarded without AddSoapHeader: this one, the Login overloads,
            // the password reset calls, the parenting calls and the validation-rule query. Only
            // logout, the blocked-password queries and the Linux password update calls
            // attach the header.
            return loginService.BeginGetPublicKey(callback, asyncState);
        }

        /// <summary>
        /// Invokes the net SoapClient method "GetPublicKey".
        /// This method completes the request for the public key.
        /// </summary>
        /// <param name="asyncResult">result returned from BeginGetPublicKey method of LoginService object.</param>
        /// <returns>key delivered via xml node</returns>
        public XmlNode EndGetPublicKey(IAsyncResult asyncResult)
        {
            // End methods add no header; the request, and any header with it, went out with the
            // matching Begin call.
            return loginService.EndGetPublicKey(asyncResult);
        }

        /// <summary>
        /// Invokes the net SoapClient method "Login" (which accepts ENCRYPTED XML data) to allow login.
        /// This method returns an AsyncResult object that is used for verification of login credentials.
        /// </summary>
        /// <param name="encryptedData">xml node of encrypted username and password pair.</param>
        /// <param name="callback">Is the AsyncCallback delegate that is called when the Login operation is completed. If this parameter is a null reference, the delegate is not invoked. </param>
        /// <param name="asyncState">Is a user-defined object that qualifies or contains information about an asynchronous operation.</param>
        /// <returns>AsycResult Object (System.IAsyncResult)</returns>
        public IAsyncResult BeginLogin(XmlNode encryptedData, AsyncCallback callback, Object asyncState)
        {
            // This overload takes the credentials already encrypted as an XmlNode, while the
            // string overload below takes them as plain text. The two differ in argument count, so
            // a null first argument still picks this one.
            return loginService.BeginLogin(encryptedData, callback, asyncState);
        }

        /// <summary>
        /// Invokes the net SoapClient method "LoginOverSecureConnection" to allow login.
        /// This method returns an AsyncResult object that is used for verification of login credentials.
        /// </summary>
        /// <param name="data">xml node of the username and password pair.</param>
        /// <param name="callback">Is the AsyncCallback delegate that is called when the Login operation is completed. If this parameter is a null reference, the delegate is not invoked. </param>
        /// <param name="asyncState">Is a user-defined object that qualifies or contains information about an asynchronous operation.</param>
        /// <returns>AsycResult Object (System.IAsyncResult)</returns>
        public IAsyncResult BeginLoginOverSecureConnection(XmlNode data, AsyncCallback callback, Object asyncState)
        {
            // Must be completed with EndLoginOverSecureConnection, not EndLogin.
            return loginService.BeginLoginOverSecureConnection(data, callback, asyncState);
        }

        /// <summary>
        /// Invokes the net SoapClient method "Login"
        /// This method returns an AsyncResult object that is used for verification of login credentials.
        /// </summary>
        /// <param name="username">unencrypted username to login.</param>
        /// <param name="password">unencrypted password to login.</param>
        /// <param name="callersCallback">Is the AsyncCallback delegate that is called when the Login operation is completed. If this parameter is a null reference, the delegate is not invoked. </param>
        /// <param name="callersState">Is a user-defined object that qualifies or contains information about an asynchronous operation.</param>
        /// <returns>AsycResult Object (System.IAsyncResult)</returns>
        public IAsyncResult BeginLogin(String username, String password, AsyncCallback callersCallback, Object callersState)
        {
            // Both BeginLogin overloads are completed by EndLogin.
            return loginService.BeginLogin(username, password, callersCallback, callersState);
        }

        /// <summary>
        /// Invokes the net SoapClient method "Login".
        /// This method completes the login request.
        /// </summary>
        /// <param name="asyncResult">result returned from BeginLogin method of LoginService object.</param>
        /// <returns>login result</returns>
        public LoginResult EndLogin(IAsyncResult asyncResult)
        {
            return loginService.EndLogin(asyncResult);
        }

        /// <summary>
        /// Invokes the net SoapClient method "LoginOverSecureConnection".
        /// This method completes the login request.
        /// </summary>
        /// <param name="asyncResult">result returned from BeginLoginOverSecureConnection method of LoginService object.</param>
        /// <returns>login result</returns>
        public LoginResult EndLoginOverSecureConnection(IAsyncResult asyncResult)
        {
            return loginService.EndLoginOverSecureConnection(asyncResult);
        }

        /// <summary>
        /// Login a user when the user's password needs to be reset. The authentication
        /// must be unencrypted, since there is no public key yet.
        /// </summary>
        /// <param name="userName">the user's user name</param>
        /// <param name="password">the user's current password</param>
        /// <param name="newPassword">the new password</param>
        /// <param name="callback">the callback method</param>
        /// <param name="asyncState">the state info passed back when the call is finished</param>
        /// <returns></returns>
        public IAsyncResult BeginLoginResetPassword(String userName, String password,
                                                    String newPassword, AsyncCallback callback, Object asyncState)
        {
            // Per its summary this call is unencrypted because no public key exists yet. It is
            // completed by EndLoginResetPassword, which returns 0 on success.
            return loginService.BeginLoginResetPassword(userName, password, newPassword, callback, asyncState);
        }

        /// <summary>
        /// Login a user when the user's password needs to be reset.
        /// </summary>
        /// <param name="asyncResult">the result identifying the call</param>
        /// <returns>0 if the login was successful, or an error code if the login was unsuccessful</returns>
        public int EndLoginResetPassword(IAsyncResult asyncResult)
        {
            return loginService.EndLoginResetPassword(asyncResult);
        }

        /// <summary>
        /// Login a user when the user's password needs to be reset.
        /// </summary>
        /// <param name="userName">the user's user name</param>
        /// <param name="password">the user's current password</param>
        /// <param name="newPassword">the new password</param>
        /// <param name="callback">the callback method</param>
        /// <param name="asyncState">the state info passed back when the call is finished</param>
        /// <returns></returns>
        public IAsyncResult BeginLoginResetPasswordOverSecureConnection(String userName, String password,
                                                    String newPassword, AsyncCallback callback, Object asyncState)
        {
            // Must be finished with EndLoginResetPasswordOverSecureConnection. Both reset forms
            // return 0 on success or an error code.
            return loginService.BeginLoginResetPasswordOverSecureConnection(userName, password, newPassword, callback, asyncState);
        }

        /// <summary>
        /// Login a user when the user's password needs to be reset.
        /// </summary>
        /// <param name="asyncResult">the result identifying the call</param>
        /// <returns>0 if the login was successful, or an error code if the login was unsuccessful</returns>
        public int EndLoginResetPasswordOverSecureConnection(IAsyncResult asyncResult)
        {
            return loginService.EndLoginResetPasswordOverSecureConnection(asyncResult);
        }

	    /// <summary>
	    /// Invokes the net SoapClient method "BeginLogout".
	    /// This method returns an AsyncResult object that is used to end the session.
	    /// </summary>
        /// <param name="callback">Is the AsyncCallback delegate that is called when the Logout operation is completed. If this parameter is a null reference, the delegate is not invoked. </param>
        /// <param name="asyncState">Is a user-defined object that qualifies or contains information about an asynchronous operation.</param>
	    /// <returns>AsycResult Object (System.IAsyncResult)</returns>
        public IAsyncResult BeginLogout(AsyncCallback callback, Object asyncState)
	    {
            // Unlike the login and parenting calls, logout goes out with the security header.
            AddSoapHeader();
            return loginService.BeginLogout(callback, asyncState);
	    }

		/// <summary>
		/// Invokes the net SoapClient method "EndLogout".
		/// This method completes the logout of the session.
		/// </summary>
		/// <param name="asyncResult">result returned from BeginLogout method of LoginService object.</param>
        public void EndLogout(IAsyncResult asyncResult)
        {
            loginService.EndLogout(asyncResult);
        }

		/// <summary>
		/// Gets the XML document of the language-specific password validation rules for the specified user name.
		/// </summary>
		/// <param name="userName">The User Name of the user who has failed a validation rule</param>
		/// <param name="language">The language code. This allows the retrieval of the strings in the specified language</param>
		/// <param name="callback">The callback method</param>
		/// <param name="asyncState">The state info passed back when the call is finished</param>
		/// <returns></returns>
		public IAsyncResult BeginGetValidationRuleInstructions(string userName, string language, AsyncCallback callback, object asyncState)
		{
			return loginService.BeginGetValidationRuleInstructions(userName, language, callback, asyncState);
		}

		/// <summary>
		/// Gets the XML document of the language-specific password validation rules for the specified user name.
		/// </summary>
		/// <param name="asyncResult">The result identifying the call</param>
		/// <returns>An XML document that contains all the validation parts whose key/value pair is the validation rule ID and the error message ID, respectively</returns>
		public XmlDocument EndGetValidationRuleInstructions(IAsyncResult asyncResult)
		{
			return loginService.EndGetValidationRuleInstructions(asyncResult);
		}

		/// <summary>
		/// Resets the ChangePassword flag for an English-only user so his password will
		/// not have to be changed upon logging in.
		/// </summary>
		/// <param name="userName">The User Name of the user to reset</param>
		public void ResetChangePasswordForEnglishUser(string userName)
		{
			loginService.ResetChangePasswordForEnglishUser(userName);
		}

		/// <summary>
		/// Gets the XML document of the language-specific blocked password text, along with the blocked password
		/// list for the specified user.
		/// </summary>
		/// <param name="userName">The name of the user who has supplied an invalid new password (one on the blocked
		///                        password)</param>
		/// <param name="language">The language code. This allows the retrieval of the strings in the specified language</param>
		/// <returns>An XML node that contains all the blocked password items. Each element has the following:
		///             key/value pair is the blocked password item ID and the blocked password text, respectively
		///          The blocked password text strings are language-specific.</returns>
		public XmlDocument GetBlockedPasswords(string userName, string language)
		{
			// The blocked-password queries are synchronous and carry the security header, unlike
			// the validation-rule query above.
			AddSoapHeader();

			return loginService.GetBlockedPasswords(userName, language);
		}

		/// <summary>
		/// Gets the XML document of the language-specific blocked password text
		/// </summary>
		/// <param name="language">The language code. This allows the retrieval of the strings in the specified language</param>
		/// <returns>An XML node that contains all the blocked password items. Each element has the following:
		///             key/value pair is the blocked password item ID and the blocked password text, respectively
		///          The blocked password text strings are language-specific.</returns>
		public XmlDocument GetBlockedPasswordList(string language)
		{
			AddSoapHeader();

			return loginService.GetBlockedPasswordList(language);
		}

        /// <summary>
        /// Creates an encrypted parenting token to maintain trust with a host.
        /// 
        /// See LoginService
        /// </summary>
        /// <param name="username"></param>
        /// <param name="password"></param>
        /// <param name="hostname"></param>
        /// <returns></returns>
        public string Parent(string username, string password, string hostname)
        {
            // Blocks until the remote host answers. The versioned overload documents an empty
            // string when parenting fails, so check the result before using it as a token.
            return loginService.Parent(username, password, hostname);
        }

        /// <summary>
        /// Creates an encrypted parenting token to maintain trust with an SCT release version of a host
        /// </summary>
        /// <param name="username"></param>
        /// <param name="password"></param>
        /// <param name="hostname"></param>
        /// <param name="releaseVersion">SCT release version of SCT client</param>
        /// <returns>Encrypted parent token when successful, otherwise empty string</returns>
        public string Parent(string username, string password, string hostname, string releaseVersion)
        {
            // releaseVersion is passed through unchecked. The async form of this overload is
            // BeginParentWithVersionInfo, not a BeginParent overload.
            return loginService.Parent(username, password, hostname, releaseVersion);
        }
        
        /// <summary>
        /// Creates an encrypted parenting token to maintain trust with a host.
        /// 
        /// See LoginService
        /// </summary>
        public IAsyncResult BeginParent(string username, string password, string hostname, AsyncCallback callback, Object asyncState)
        {
            return loginService.BeginParent(username, password, hostname, callback, asyncState);
        }

        /// <summary>
        /// Creates an encrypted parenting token to maintain trust with an SCT release version of a host
        /// </summary>
        public IAsyncResult BeginParentWithVersionInfo(string username, string password, string hostname, string releaseVersion, AsyncCallback callback, Object asyncState)
        {
            return loginService.BeginParentWithVersionInfo(username, password, hostname, releaseVersion, callback, asyncState);
        }

        /// <summary>
        /// Creates an encrypted parenting token to maintain trust with a host.
        /// 
        /// See LoginService
        /// </summary>
        /// <param name="asyncResult"></param>
        /// <returns></returns>
        public String EndParent(IAsyncResult asyncResult)
        {
            // Pairs only with BeginParent. Results from BeginParentWithVersionInfo go to
            // EndParentWithVersionInfo.
            return loginService.EndParent(asyncResult);
        }

        /// <summary>
        /// Creates an encrypted parenting token to maintain trust with an SCT release version of a host
        /// </summary>
        public String EndParentWithVersionInfo(IAsyncResult asyncResult)
        {
            return loginService.EndParentWithVersionInfo(asyncResult);
        }

        /// <summary>
        /// Creates an encrypted parenting token for reverse parenting to maintain trust with a host 
        /// </summary>
        /// <param name="username"></param>
        /// <param name="password"></param>
        /// <param name="hostname"></param>
        /// <returns></returns>
        public string ReverseParent(string username, string password, string hostname)
        {
            // Takes the same arguments as Parent but calls the separate ReverseParent web method.
            return loginService.ReverseParent(username, password, hostname);
        }

        /// <summary>
        /// Creates an encrypted parenting token for reverse parenting to maintain trust with a host
        /// </summary>
        public IAsyncResult BeginReverseParent(string username, string password, string hostname,
                                                AsyncCallback callback, Object asyncState)
        {
            return loginService.BeginReverseParent(username, password, hostname, callback, asyncState);
        }

	    /// <summary>
	    /// Creates an encrypted parenting token for reverse parenting to maintain trust with a host
	    /// </summary>
	    /// <param name="asyncResult"></param>
	    /// <returns></returns>
        public String EndReverseParent(IAsyncResult asyncResult)
	    {
            return loginService.EndReverseParent(asyncResult);
	    }

        /// <summary>
        /// Device form of parenting: only the credentials are sent, with no host name and no
        /// security header.
        /// </summary>
        public string ParentDevice(string username, string password)
	    {
            return loginService.ParentDevice(username, password);
	    }

        public IAsyncResult BeginParentDevice(string username, string password, AsyncCallback callback, Object asyncState)
        {
            // Finished by EndParentDevice, which returns the token string.
            return loginService.BeginParentDevice(username, password, callback, asyncState);
        }

        public string EndParentDevice(IAsyncResult asyncResult)
        {
            return loginService.EndParentDevice(asyncResult);
        }

	    /// <summary>
	    /// Resets the Linux user account password to that used as the Garvevex-Core password.
	    /// </summary>
	    /// <returns>true if the password is updated successfully, false if the Linux OS is not there
	    /// or there is some other problem.</returns>
        public bool UpdateLinuxOSAccountPassword(string password)
        {
            // The synchronous update carries the security header. Per its summary, false means the
            // Linux OS is absent or the update failed.
            AddSoapHeader();
            return loginService.UpdateLinuxOSAccountPassword(password);
        }

        /// <summary>
        /// Begins asynchronous reset of the Linux user account password to that used as the Garvevex-Core password.
        /// </summary>
        public IAsyncResult BeginUpdateLinuxOSAccountPassword(string password, AsyncCallback callback, Object asyncState)
        {
            AddSoapHeader();
            return loginService.BeginUpdateLinuxOSAccountPassword(password, callback, asyncState);
        }

	    /// <summary>
	    /// Resets the Linux user account password to that used as the Garvevex-Core password.
	    /// </summary>
        public bool EndUpdateLinuxOSAccountPassword(IAsyncResult asyncResult)
	    {
            return loginService.EndUpdateLinuxOSAccountPassword(asyncResult);
	    }
	}
}
