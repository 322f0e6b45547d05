using System;
using System.Text;
using System.Threading;
using System.Xml;
using SolreTra.Garvevex.GarvevexSecurityLibrary.Cryptography.RSA;
using SolreTra.Garvevex.Logging;
using SolreTra.Garvevex.WebReferences;
using SolreTra.GarvevexIII.WebReferences;
using GarvevexSoapHttpClientProtocol = SolreTra.GarvevexIII.WebReferences.GarvevexSoapHttpClientProtocol;
using LoginService = SolreTra.GarvevexIII.WebReferences.LoginService;

namespace SolreTra.GarvevexIII.Security
{
    /// <summary>
    ///  This is the link between the windows service and its client proxy
    /// </summary>
    public abstract class SecureWebServiceProtocol : IDisposable
    {
        protected GarvevexSoapHttpClientProtocol proxyClass;

        private LoginScheme scheme;

        public virtual void Dispose()
        {
            if (proxyClass != null)
            {
                proxyClass.Dispose();
                proxyClass = null;
            }
        }

        protected SecureWebServiceProtocol( GarvevexSoapHttpClientProtocol proxyClass)
        {
            this.proxyClass = proxyClass;
            this.proxyClass.Timeout = 30000;
        }

        public LoginResult LoginResult
        {
            get { return proxyClass.LoginResult; }
            set { proxyClass.LoginResult = value; }
        }

        // Note : this value can and will get overwritten by the result of a sitedirectory discovery operation
        private string hostname = "localhost";

        private int port = SolreTra.Garvevex.UrlSettings.Instance.SiteDirectorPort;

        public string Hostname
        {
            // It's assumed the "higher level software" will always call this method before
            // invoking any other methods the client defines.
            get { return hostname; }
            set
            { 
                // Need to invalidate the connection manager cache entry based on the older hostname being replaced.
                GarvevexClientConnectionManager.Instance.InvalidateCacheForHost(hostname);

                hostname = value;
                UriBuilder asuri = new UriBuilder(proxyClass.Url);
                if (asuri.Port != port)
                {
                    asuri.Port = port;
                }

                if (hostname != string.Empty)
                {
                    asuri.Host = hostname;
                    proxyClass.Url = asuri.ToString();
                    // Need to create a new connection manager cache entry once the new hostname is used.
                    CreateConnectionManagerNonperishableEntry();
                }
            }
        }

        public int Port
        {
            get { return port; }
            set
            {
                port = value;

                UriBuilder asuri = new UriBuilder(proxyClass.Url);
                if (asuri.Port != port)
                {
                    asuri.Port = port;
                }
                proxyClass.Url = asuri.ToString();

                // Need to create a new connection manager cache entry once the new port number is used.
                CreateConnectionManagerNonperishableEntry();
            }
        }

        // Connection type (HTTP or HTTPS)
        public LoginScheme Scheme
        {
            get { return scheme; }
            set
            {
                if (scheme != value)
                {
                    scheme = value;
                    if (scheme == LoginScheme.DEPENDS)
                    {
                        // Need to invalidate the connection manager cache entry in order to perform HTTPS-first-HTTP-next Discovery logic.
                        GarvevexClientConnectionManager.Instance.InvalidateCacheForHost(hostname);
                    }
                    else
                    {
                        // Need to create/refresh a connection manager cache entry to force the use of either HTTP or HTTPS connection scheme.
                        CreateConnectionManagerNonperishableEntry();
                    }
                }

                UriBuilder asuri = new UriBuilder(proxyClass.Url);
                if (asuri.Scheme != scheme.ToUriSchemeString())
                {
                    asuri.Scheme = scheme.ToUriSchemeString();
                }
                proxyClass.Url = asuri.ToString();
            }
        }

        /// <summary>
        /// This function creates a connection-specific nonperishable entry inside the GarvevexClientConnectionManager when using one of the connection schemes
        /// that guarantees to use either HTTP or HTTPS every time (SecureConnection / InsecureConnection).
        /// The nonperishable entry avoids the invocation of the connection behavior performing the connection schemes parallel auto-detection logic.
        /// </summary>
        protected void CreateConnectionManagerNonperishableEntry()
        {
            if (scheme != LoginScheme.DEPENDS)
            {
               GarvevexClientConnectionManager.Instance.SetSchemeForHost(this.hostname, this.port, scheme.ToUriSchemeString());
            }
        }


        // In this method we don't have to worry about the client context of execution. We are relying on the
        // client to do that.
        public static void LoginResetPassword(String host, String username, String password, String newPassword, SecureLoginService secureLoginService, Boolean useOldSecurity)
        {
            try
            {
                HttpsOrHttpParallelConnectionBehavior connectionMonitor = new HttpsOrHttpParallelConnectionBehavior();
               
                HttpsOrHttpDefaultConnectionBehavior.ConnectionEntry connection = connectionMonitor.DetectConnectionScheme(host);

                if (connection == null || connection.Scheme == "https") // https
                {
                    IAsyncResult async = secureLoginService.BeginLoginResetPasswordOverSecureConnection(
                                                         username, password, newPassword, null, null);
                    WaitHandle waitOnAsync = async.AsyncWaitHandle;
                    WaitHandle.WaitAll(new WaitHandle[] { waitOnAsync });
                    secureLoginService.EndLoginResetPasswordOverSecureConnection(async);
                }
                else  // http
                {
                    if (useOldSecurity)
                    {
                        password = SecurityUtils.HashString(password);
                        newPassword = SecurityUtils.HashString(newPassword);
                    }
                    else
                    {
                        // Needs encryption and encoding.
                        var utf8 = new UTF8Encoding();
                        Byte[] encryptedUserName = RSAEncryption.EncryptLegacy(utf8.GetBytes(username));
                        Byte[] encryptedPassword = RSAEncryption.EncryptLegacy(utf8.GetBytes(password));
                        Byte[] encryptedNewPassword = RSAEncryption.EncryptLegacy(utf8.GetBytes(newPassword));

                        username = Convert.ToBase64String(encryptedUserName);
                        password = Convert.ToBase64String(encryptedPassword);
                        newPassword = Convert.ToBase64String(encryptedNewPassword);
                    }

                    IAsyncResult async = secureLoginService.BeginLoginResetPassword(username, password, newPassword, null, null);
                    WaitHandle waitOnAsync = async.AsyncWaitHandle;
                    WaitHandle.WaitAll(new WaitHandle[] { waitOnAsync });
                    secureLoginService.EndLoginResetPassword(async);
                }
            }
            catch (Exception e)
            {
                log.Write(Level.ERROR, e.Message); // Not localized, Event Viewer only
                throw;
            }

        }

        public virtual LoginResult Login( string username, string password )
        {

            LoginService loginService = new LoginService(this.IsSctUrl);

            UriBuilder loginServiceUrlBuilder = new UriBuilder(loginService.Url);
            if (loginServiceUrlBuilder.Port != port)
            {
                loginServiceUrlBuilder.Port = port;
            }

            UriBuilder protocolUrlBuilder = new UriBuilder(proxyClass.Url);
            if (protocolUrlBuilder.Port != port)
            {
                protocolUrlBuilder.Port = port;
            }

            proxyClass.Url = protocolUrlBuilder.ToString();

            loginServiceUrlBuilder.Host = protocolUrlBuilder.Host;
            loginService.Url = loginServiceUrlBuilder.ToString();



            LoginResult loginResult = null;

            // Determine how credentials must be encrypted before sending them to the controller
            // The most logical way to achieve this is to leverage the connection behavior of the WebServiceProtocol base class as
            // it has done the leg work for us.  The challenge here is that it is not possible at this level to determine if the
            // controller is operating in fips mode or not.  The creation of the public key that would normally be available for
            // encrypting the credentials is all based on the fips mode setting on the controller.  This means that we can not
            // create a public key for the controller in this method at this level without knowing the fips state.

            LoginScheme connectionScheme = scheme;

            if (scheme == LoginScheme.DEPENDS)
            {
                HttpsOrHttpParallelConnectionBehavior monitor = new HttpsOrHttpParallelConnectionBehavior();
                HttpsOrHttpDefaultConnectionBehavior.ConnectionEntry connection = monitor.DetectConnectionScheme(Hostname);

                if (connection == null) // https
                {
                    connectionScheme = LoginScheme.HTTPS;
                }
                else
                {
                    switch (connection.Scheme)
                    {
                        case "https":
                           connectionScheme = LoginScheme.HTTPS;
                           break;
                        default:
                           connectionScheme = LoginScheme.HTTP;
                           break;
                    }
                }
            }

            if (connectionScheme == LoginScheme.HTTPS)
            {
                XmlNode userCredentials = SecurityUtils.ConstructSiteLogInXmlHeader("Do not need", username, password);

                // over this layer SSL encryption will take place so there is no need to encrypt here
                loginResult = loginService.LoginOverSecureConnection(userCredentials);
            }
            else
            {
                XmlNode userCredentials = SecurityUtils.ConstructSiteLogInXmlHeader(loginService.GetPublicKey().OuterXml, username, SecurityUtils.HashString(password)); // hashing password.

                // this method performs its own encryption based on fips mode being off
                loginResult = loginService.Login(userCredentials);
            }

            AddSoapHeader(proxyClass, loginResult);

            return proxyClass.LoginResult;
        }


        protected void AddSoapHeader(String userName)
        {
            AddSoapHeader();
            proxyClass.LoginResult.UserName = userName;
        }


        protected void AddSoapHeader()
        {
            if (proxyClass.LoginResult == null)
            {
                LoginResult loginResult =
                        IntraComputerSecurity.GetLoginResult(proxyClass.InternalClock.CurrentTime);

                AddSoapHeader(proxyClass, loginResult);
            }
        }


        protected void AddSoapHeader(GarvevexSoapHttpClientProtocol proxyClass, LoginResult result)
        {
            proxyClass.LoginResult = result;
        }


        public String Url
        {
            get { return proxyClass.Url; }
        }

        public void Discover()
        {
            proxyClass.Discover();
        }

        public int Timeout
        {
            get { return proxyClass.Timeout; }
            set { proxyClass.Timeout = value; }
        }

        public bool IsSctUrl
        {
            get { return (proxyClass.Url.IndexOf("/Tool/") != -1); }

            set
            {
                if (value == true)
                {
                    if (IsSctUrl == false)
                    {
                        proxyClass.Url = proxyClass.Url.Replace("/WS/", "/Tool/");
                    }
                }
                else
                {
                    if (IsSctUrl == true)
                    {
                        proxyClass.Url = proxyClass.Url.Replace("/Tool/", "/WS/");
                    }
                }
            }
        }

        public bool IsSimulationUrl
        {
            get { return (proxyClass.Url.IndexOf("/simulation/") != -1); }

            set
            {
                if (value == true)
                {
                    if (IsSimulationUrl == false)
                    {
                        proxyClass.Url = proxyClass.Url.Replace("/WS/", "/simulation/");
                    }
                }
                else
                {
                    if (IsSimulationUrl == true)
                    {
                        proxyClass.Url = proxyClass.Url.Replace("/simulation/", "/WS/");
                    }
                }
            }
        }

        /// <summary>
        /// Logger used to record exceptions.
        /// </summary>
        private static SolreTra.Garvevex.Logging.ILog log = SolreTra.Garvevex.Logging.LogFactory.getInstance();
    }
}
