using SolreTra.GarvevexIII.Security;
using SolreTra.GarvevexIII.Security.Radius;
using SolreTra.GarvevexIII.WebReferences;
using SolreTra.GarvevexIII.WebServices.Interfaces;
using System;
using System.Xml;

namespace SolreTra.Garvevex.Security
{
	/// <summary>
	/// Secure proxy for the RadiusSecurityService with header.
	/// </summary>
	public class SecureRadiusSecurityService : SecureWebServiceProtocol, IAsyncRadiusSecurityService
    {
        readonly RadiusSecurityServiceProxy radiusSecurityService;

        /// <summary>
        /// Constructor.
        /// </summary>
        public SecureRadiusSecurityService() : this(string.Empty, UrlSettings.Instance.SiteDirectorPort)
        { }

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="targetHost"></param>
		/// <param name="targetPort"></param>
		/// <param name="isSctUrl"></param>
		public SecureRadiusSecurityService(string targetHost, int targetPort, bool isSctUrl) : base(new RadiusSecurityServiceProxy())
        {
            Hostname = targetHost;
            Port = targetPort;
            IsSctUrl = isSctUrl;
            radiusSecurityService = (RadiusSecurityServiceProxy)proxyClass;
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="targetHost"></param>
        /// <param name="targetPort"></param>
        public SecureRadiusSecurityService(string targetHost, int targetPort) : this(targetHost, targetPort, false)
        { }

        /// <summary>
        /// Asynchronously calls GetRadiusUsers on the proxy.
        /// </summary>
        /// <param name="callback"></param>
        /// <param name="asyncState"></param>
        /// <returns></returns>
        public IAsyncResult BeginGetRadiusUsers(AsyncCallback callback, object asyncState)
        {
            AddSoapHeader();
            return radiusSecurityService.BeginGetRadiusUsers(callback, asyncState);
        }

        /// <summary>
        /// Returns the result of GetRadiusUsers.
        /// </summary>
        /// <param name="asyncResult"></param>
        /// <returns></returns>
        public string[] EndGetRadiusUsers(IAsyncResult asyncResult)
        {
            return radiusSecurityService.EndGetRadiusUsers(asyncResult);
        }

        /// <summary>
        /// Asynchronously calls SetRadiusConfigurationEx on the proxy.
        /// </summary>
        /// <param name="ServerPort"></param>
        /// <param name="Enabled"></param>
        /// <param name="ClientPort"></param>
        /// <param name="Server"></param>
        /// <param name="NASIdentifier"></param>
        /// <param name="SharedSecret"></param>
        /// <param name="AuthenticationMechanism"></param>
        /// <param name="callback"></param>
        /// <param name="asyncState"></param>
        /// <returns></returns>
        public IAsyncResult BeginSetRadiusConfiguration(
                int ServerPort, bool Enabled, int ClientPort, string Server, string NASIdentifier,
                string SharedSecret, string AuthenticationMechanism, AsyncCallback callback, object asyncState)
        {
            AddSoapHeader();
            return radiusSecurityService.BeginSetRadiusConfiguration(ServerPort, Enabled, ClientPort, Server, NASIdentifier, SharedSecret, AuthenticationMechanism, callback, asyncState);
        }

        /// <summary>
        /// Completes the SetRadiusConfigurationEx call.
        /// </summary>
        /// <param name="asyncResult"></param>
        public void EndSetRadiusConfiguration(IAsyncResult asyncResult)
        {
            radiusSecurityService.EndSetRadiusConfiguration(asyncResult);
        }

        /// <summary>
        /// Asynchronously calls GetRadiusConfiguration on the proxy.
        /// </summary>
        /// <param name="callback"></param>
        /// <param name="asyncState"></param>
        /// <returns></returns>
        public IAsyncResult BeginGetRadiusConfiguration(AsyncCallback callback, object asyncState)
        {
	        AddSoapHeader();
			return radiusSecurityService.BeginGetRadiusConfiguration(callback, asyncState);
        }

        /// <summary>
        /// Returns the result of GetRadiusConfiguration.
        /// </summary>
        /// <param name="asyncResult"></param>
        /// <returns></returns>
        public RadiusConfiguration EndGetRadiusConfiguration(IAsyncResult asyncResult)
        {
            return radiusSecurityService.EndGetRadiusConfiguration(asyncResult);
        }

        /// <summary>
        /// Asynchronously calls GetRadiusFeatureDetail on the proxy.
        /// </summary>
        /// <param name="callback"></param>
        /// <param name="asyncState"></param>
        /// <returns></returns>
        public IAsyncResult BeginGetRadiusFeatureDetail(AsyncCallback callback, object asyncState)
        {
            return radiusSecurityService.BeginGetRadiusFeatureDetail(callback, asyncState);
        }

        /// <summary>
        /// Returns the result of GetRadiusFeatureDetail.
        /// </summary>
        /// <param name="asyncResult"></param>
        /// <returns></returns>
        public XmlNode EndGetRadiusFeatureDetail(IAsyncResult asyncResult)
        {
            return radiusSecurityService.EndGetRadiusFeatureDetail(asyncResult);
        }
    }
}
