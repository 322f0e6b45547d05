using Garvevex.Components.Soap;
using Garvevex.Components.Soap.Components;
using Garvevex.Components.Soap.Components.Login;
using Garvevex.Components.Soap.Constants;
using Garvevex.Components.Soap.Containers;
using System;
using System.Threading;
using System.Threading.Tasks;
using System.Xml.Linq;
using MDM = SolreTra.Tools.Garvevex.DeviceMessaging;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Soap
{
    /// <summary>
    /// Encapsulates a <see cref="SoapContext"/> allowing it to be disposed.  Disposing a context results in a logout request being sent to the specified server to invalidate the <see cref="SoapContext.SecurityToken"/> used.
    /// </summary>
    /// <remarks>
    /// Dispose() should be used to invalidate a connection to the SOAP server after it is no longer needed; <seealso cref="Expire"/> prevents that logout.
    /// </remarks>
    public sealed class AutoLogoutSoapContext : SoapContext, IDisposable
    {
        /// <summary>
        /// Held separately from the adapter so logout still works after the adapter's context scope
        /// has ended.
        /// </summary>
        readonly ISoapClient ClientForLogout;
        bool disposedValue = false;

        /// <summary>
        /// Initializes a new instance of <see cref="AutoLogoutSoapContext"/> by specifying all properties of a <see cref="SoapContext"/>.
        /// </summary>
        /// <param name="baseWebServiceAddress">The location of the Garvevex server's SOAP web services (e.g., https://garvevexserver/GarvevexIII/WS/).</param>
        /// <param name="soapEnvelope">A <see cref="XDocument"/> containing the SOAP envelope data of a Login response.</param>
        /// <param name="logoutClient">An instance of an implementation of the <see cref="ISoapClient"/> interface to use with logout.</param>
        /// <exception cref="ArgumentNullException"><paramref name="logoutClient"/> is <see langword="null"/>.</exception>
        /// <exception cref="SoapException">The SOAP envelope did not contain the expected XML data.</exception>
        public AutoLogoutSoapContext(Uri baseWebServiceAddress, XDocument soapEnvelope, ISoapClient logoutClient) : base(baseWebServiceAddress, soapEnvelope)
        {
            ClientForLogout = logoutClient ?? throw new ArgumentNullException(nameof(logoutClient));
        }

        /// <summary>
        /// Initializes a new instance of <see cref="AutoLogoutSoapContext"/> from the specified data.
        /// For example, this allows the securityToken to be reused between runs of an application.
        /// </summary>
        /// <param name="baseWebServiceAddress">The location of the Garvevex server's SOAP web services (e.g., https://garvevexserver/GarvevexIII/WS/).</param>
        /// <param name="userId">The unique user ID associated with the username of this security context.</param>
        /// <param name="userName">The user account name on the Garvevex server that this context authenticates as.</param>
        /// <param name="securityToken">The securityToken associated with this security context.</param>
        /// <param name="logoutClient">An instance of an implementation of the <see cref="ISoapClient"/> interface to use with logout.</param>
        /// <exception cref="ArgumentNullException"><paramref name="baseWebServiceAddress"/>, <paramref name="userName"/>, <paramref name="securityToken"/>, or <paramref name="logoutClient"/> is <see langword="null"/>.</exception>
        public AutoLogoutSoapContext(Uri baseWebServiceAddress, int userId, string userName, string securityToken, ISoapClient logoutClient) : base(baseWebServiceAddress, userId, userName, securityToken)
        {
            ClientForLogout = logoutClient ?? throw new ArgumentNullException(nameof(logoutClient));
        }

        /// <summary>
        /// Marks the context as expired so that disposing it sends no logout request to the server.
        /// </summary>
        /// <remarks>
        /// Dispose() is called automatically at the end of a using(..) block.
        /// </remarks>
        public void Expire()
        {
            // Shares the disposed flag, so an expired context never sends a logout and later
            // Dispose calls do nothing.
            disposedValue = true;
        }

        async Task Logout(CancellationToken cancellationToken)
        {
            // Guards against a second logout for the same token.
            if (disposedValue)
            {
                return;
            }

            var logoutElement = new XElement(MDM.Soap.GarvevexWebServices.LoginNamespace + "Logout");

            // Logout authenticates with this context's own token rather than the adapter's current
            // context.
            var envelope = SoapEnvelope.Create(
                    new SoapHeader(new[] { new LoginResult(MDM.Soap.GarvevexWebServices.LoginNamespace.NamespaceName, SecurityToken,
                        new LoginUser(UserId, UserName)).ToXml() }),
                    new SoapBody(new[] { logoutElement }), null,
                    null);
            var serviceEndpointUri = new Uri(BaseWebServiceAddress, MDM.Soap.GarvevexWebServices.LoginServiceEndpoint);
            var serviceEndpoint = serviceEndpointUri.ToString();
            // Writes the raw logout response to the console rather than to a logger.
            Console.WriteLine((await ClientForLogout.Send(serviceEndpoint, envelope, new[] {
                new RequestHeader(SoapNames.ActionRequestHeader, MDM.Soap.GarvevexWebServices.LoginActionPrefix + "Logout")},
                cancellationToken).ConfigureAwait(false)).ToString());
            // Set only after a successful send; if the send throws, the flag stays false and a
            // later Dispose tries again.
            disposedValue = true;
        }
        /// <summary>
        /// Sends a logout message to the server, disposing the session if successful.
        /// </summary>
        /// <remarks>
        /// Dispose() is called automatically at the end of a using(..) block.
        /// Best practice is to use a using(..) and call Dispose() inside.
        /// </remarks>
        public void Dispose()
        {
            // The task is not awaited: Dispose returns before logout completes, and any failure in
            // the send is not observed here.
            Logout(CancellationToken.None);
            GC.SuppressFinalize(this);
        }
    }
}
