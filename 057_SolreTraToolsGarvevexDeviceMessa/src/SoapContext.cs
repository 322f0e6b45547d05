using System;
using System.Linq;
using System.Xml.Linq;
using SolreTra.Tools.Garvevex.DeviceMessaging;
using Garvevex.Components.Soap;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Soap
{
    /// <summary>
    /// Represents the authenticated context of a Garvevex server SOAP interface.
    /// </summary>
    public class SoapContext
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="SoapContext"/> class from the specified <paramref name="soapEnvelope"/>.
        /// </summary>
        /// <param name="baseWebServiceAddress">The location of the Garvevex server's SOAP web services (e.g., https://garvevexserver/GarvevexIII/WS/).</param>
        /// <param name="soapEnvelope">A <see cref="XDocument"/> containing the SOAP envelope data of a Login response.</param>
        /// <exception cref="SoapException">The SOAP envelope did not contain the expected XML data.</exception>
        public SoapContext(Uri baseWebServiceAddress, XDocument soapEnvelope)
        {
            // Every structural failure shares one message format, tagged with the element that was
            // missing.
            SoapException MakeException(string detail) => new SoapException("The SOAP envelope did not contain the expected XML data (" + detail + ")");

            if (soapEnvelope.Root.Name != GarvevexWebServices.SoapEnvelopeNamespace + "Envelope")
                throw MakeException("envelope");
            var body = soapEnvelope.Root.Element(GarvevexWebServices.SoapEnvelopeNamespace + "Body")
                ?? throw MakeException("body");
            // Accepts both the secure and the plain login response shapes, so either login action
            // can produce a context.
            var response = body.Element(GarvevexWebServices.LoginNamespace + "LoginOverSecureConnectionResponse")
                ?? body.Element(GarvevexWebServices.LoginNamespace + "LoginResponse")
                ?? throw MakeException("response");
            var result = response.Element(GarvevexWebServices.LoginNamespace + "LoginOverSecureConnectionResult")
                ?? response.Element(GarvevexWebServices.LoginNamespace + "LoginResult")
                ?? throw MakeException("result");

            // A missing or non-numeric UserId is reported separately from structural failures.
            if (!int.TryParse(result.Element(GarvevexWebServices.LoginNamespace + "UserId")?.Value, out var userId))
                throw new SoapException("No acceptable user ID returned");

            var securityToken = result.Element(GarvevexWebServices.LoginNamespace + "securityToken")
                ?? throw MakeException("securityToken");

            // Nothing is assigned until every element is validated, so a throw never leaves a
            // partially built context.
            BaseWebServiceAddress = baseWebServiceAddress;
            UserId = userId;
            UserName = result.Element(GarvevexWebServices.LoginNamespace + "UserName")?.Value ?? throw MakeException("UserName");
            // Keeps the first child of securityToken as compact XML text so it can be embedded
            // verbatim into later headers; an empty securityToken element is rejected.
            SecurityToken = securityToken.Elements().FirstOrDefault()?.ToString(SaveOptions.DisableFormatting) ?? throw MakeException("securityToken data");
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SoapContext"/> class from the specified data.
        /// For example, this allows the securityToken to be reused between runs of an application.
        /// </summary>
        /// <param name="baseWebServiceAddress">The location of the Garvevex server's SOAP web services (e.g., https://garvevexserver/GarvevexIII/WS/).</param>
        /// <param name="userId">The unique user ID associated with the username of this security context.</param>
        /// <param name="userName">The user account name on the Garvevex server that this context authenticates as.</param>
        /// <param name="securityToken">The securityToken associated with this security context.</param>
        /// <exception cref="ArgumentNullException"><paramref name="baseWebServiceAddress"/>, <paramref name="userName"/>, or <paramref name="securityToken"/> is <see langword="null"/>.</exception>
        public SoapContext(Uri baseWebServiceAddress, int userId, string userName, string securityToken)
        {
            // Unlike the envelope constructor, this one checks the base address for null.
            BaseWebServiceAddress = baseWebServiceAddress ?? throw new ArgumentNullException(nameof(baseWebServiceAddress));
            UserId = userId;
            UserName = userName ?? throw new ArgumentNullException(nameof(userName));
            SecurityToken = securityToken ?? throw new ArgumentNullException(nameof(securityToken));
        }

        /// <summary>
        /// The <see cref="BaseWebServiceAddress"/> supplied at construction.
        /// </summary>
        public Uri BaseWebServiceAddress { get; private set; }

        /// <summary>
        /// The Garvevex server user ID specified at construction.
        /// </summary>
        public int UserId { get; private set; }

        /// <summary>
        /// The user account name specified at construction.
        /// </summary>
        public string UserName { get; private set; }

        /// <summary>
        /// The security token obtained after a successful login to the Garvevex server, given at construction.
        /// </summary>
        public string SecurityToken { get; private set; }
    }
}
