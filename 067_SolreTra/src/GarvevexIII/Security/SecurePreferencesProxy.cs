using System;
using System.Xml;
using SolreTra.GarvevexIII.WebReferences;
using SolreTra.GarvevexIII.WebServices.Interfaces;


namespace SolreTra.GarvevexIII.Security
{
    /// <summary>
    /// Wraps the generated preferences proxy. Each Begin call adds the security header before the
    /// request starts; End calls only collect the reply.
    /// </summary>
    public sealed class SecurePreferencesProxy : SecureWebServiceProtocol, IAsyncPreferences
    {
        private PreferencesProxy preferences;

        public SecurePreferencesProxy() :this(string.Empty) {}

        /// <summary>
        /// Returns a new SecurePreferencesProxy instance configured
        /// to communicate with the specified host (IP address).
        /// </summary>
        /// <param name="hostName">The IP address of a Site Director server.</param>
        /// <param name="port">The port number to use to connect to the Site Director server.</param>
        public SecurePreferencesProxy(string hostName, ushort port) : this(hostName) 
        {
            // The chained constructor has already set Hostname and cached the proxy; only the port
            // is added here.
            Port = port;
        }

        /// <summary>
        /// Returns a new SecurePreferencesProxy instance configured
        /// to communicate with the specified host (IP address).
        /// </summary>
        /// <param name="hostName">The IP address of a Site Director server.</param>
        public SecurePreferencesProxy(string hostName) : base(new PreferencesProxy())
        {
            Hostname = hostName;
            // The typed reference is cached once here so calls skip the cast; nothing in this
            // class reassigns it.
            preferences = (PreferencesProxy)proxyClass;
        }

        /// <summary>
        /// Returns a new SecurePreferencesProxy instance configured
        /// to communicate with the specified host (IP address).
        /// </summary>
        /// <param name="hostName">The IP address of a Site Director server.</param>
        /// <param name="isSctUrl">Identifies if the URL should be an .sct url.</param>
        public SecurePreferencesProxy(string hostName, bool isSctUrl) : base(new PreferencesProxy(isSctUrl))
        {
            Hostname = hostName;
            // Same caching as the host-only constructor, but here the proxy is built with the .sct
            // choice.
            preferences = (PreferencesProxy)proxyClass;
        }
        #region Public Methods

        public IAsyncResult BeginGetPreferences(int preferencesType, AsyncCallback userCallback, object userState)
        {
            AddSoapHeader();
            return preferences.BeginGetPreferences(preferencesType, userCallback, userState);
        }
        public XmlNode EndGetPreferences(IAsyncResult userContext)
        {
            return preferences.EndGetPreferences(userContext);
        }

        public IAsyncResult BeginGetUserPreferences(string userIdList, AsyncCallback userCallback, object userState)
        {
            AddSoapHeader();
            return preferences.BeginGetUserPreferences(userIdList,userCallback, userState);
        }

        public XmlNode EndGetUserPreferences(IAsyncResult userContext)
        {
            return preferences.EndGetUserPreferences(userContext);
        }

        public IAsyncResult BeginSetPreferences(XmlNode preferencesListRequest, AsyncCallback userCallback, object userState)
        {
            AddSoapHeader();
            return preferences.BeginSetPreferences(preferencesListRequest, userCallback, userState);
        }

        public XmlNode EndSetPreferences(IAsyncResult userContext)
        {
            return preferences.EndSetPreferences(userContext);
        }

        public XmlNode SetPreferences(XmlNode preferencesListRequest)
        {
            AddSoapHeader();
            return preferences.SetPreferences(preferencesListRequest);
        }
        #endregion
    }
}
