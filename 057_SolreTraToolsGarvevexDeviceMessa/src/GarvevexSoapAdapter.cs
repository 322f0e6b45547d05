using Garvevex.Components.Soap;
using Microsoft.Extensions.Logging;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Xml.Linq;
using MDM = SolreTra.Tools.Garvevex.DeviceMessaging;
using Garvevex.Components.Soap.Components.Login;
using Garvevex.Components.Soap.Components;
using Garvevex.Components.Soap.Constants;
using Garvevex.Components.Soap.Containers;
using SolreTra.Tools.Garvevex.DeviceMessaging.Utils;
using System.Xml;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Soap
{
    /// <summary>
    /// Encapsulates all requests and responses to/from a SOAP connection to a Garvevex server on behalf of a <see cref="Switchboard.RequestHandler{TAdapter, TRequest, TResponse}"/>.
    /// </summary>
    /// <remarks>
    /// <para>
    /// All public members of this class are thread-safe.
    /// </para>
    /// </remarks>
    public class GarvevexSoapAdapter : Switchboard.Adapter
    {
        /// <summary>
        /// Relative to the base web service address, so it resolves under the base path only when
        /// that base ends with a slash, as the prefixes built below do.
        /// </summary>
        internal const string MonitoringAndCommandingWebServiceUrl = "Item/MonitoringAndCommanding.asmx";

        readonly ISoapClient Client;
        SoapContext DefaultContext;
        /// <summary>
        /// Flows with the async call chain, so each awaited operation keeps its own context while
        /// other operations run concurrently on the same adapter.
        /// </summary>
        readonly AsyncLocal<SoapContext> AsyncContext = new AsyncLocal<SoapContext>();

        /// <summary>
        /// Initializes a new instance of the <see cref="GarvevexSoapAdapter"/> class given an implementation of <see cref="ISoapClient"/>.
        /// </summary>
        /// <param name="logger">An instance of a logger that can be used to send log message to upon request.</param>
        /// <param name="soapClient">An instance of an implementation of the <see cref="ISoapClient"/> interface </param>
        public GarvevexSoapAdapter(ILogger logger, ISoapClient soapClient)
            : base()
        {
            Log = logger ?? throw new ArgumentNullException(nameof(logger));
            Client = soapClient ?? throw new ArgumentNullException(nameof(soapClient));
        }

        /// <summary>
        /// Returns the appropriate <see cref="SoapContext"/> for use with the current operation.
        /// </summary>
        /// <remarks>
        /// If <see cref="UseDefaultContext"/> was previously called, the default context is always returned.
        /// Otherwise, the thread-local context of <see cref="UseContext"/> is returned.
        /// </remarks>
        /// <exception cref="InvalidOperationException">No SOAP context available.</exception>
        public SoapContext SoapContext
        {
            get
            {
                // Once a default context is set it wins over every per-operation context, and
                // there is no way to clear it.
                if (DefaultContext != null)
                    return DefaultContext;
                // Accessed by every authenticated send; reaching this without UseContext or
                // UseDefaultContext means the caller forgot to scope a context.
                if (AsyncContext.Value == null)
                    throw new InvalidOperationException("No SOAP context available.");
                return AsyncContext.Value;
            }
        }

        /// <summary>
        /// Sets the default <see cref="SoapContext"/> for the adapter.
        /// This method is generally only used for testing purposes.
        /// </summary>
        /// <param name="context">The default <see cref="SoapContext"/> to use when sending all SOAP requests.</param>
        /// <exception cref="ArgumentNullException"><paramref name="context"/> is <see langword="null"/>.</exception>
        public void UseDefaultContext(SoapContext context)
        {
            DefaultContext = context ?? throw new ArgumentNullException(nameof(context));
        }

        /// <summary>
        /// Configures the current <see cref="GarvevexSoapAdapter.SoapContext"/> for the current thread until the returned value is disposed.
        /// </summary>
        /// <remarks>
        /// <see cref="UseContext(SoapContext)"/> returns an <see cref="IDisposable"/> which <em>effectively</em> removes the <paramref name="context"/> from the adapter when disposed.
        /// </remarks>
        /// <param name="context">The <see cref="GarvevexSoapAdapter.SoapContext"/> to use.</param>
        /// <returns>An <see cref="IDisposable"/> that represents the removal of the given <paramref name="context"/> from the current adapter.</returns>
        /// <exception cref="ArgumentNullException"><paramref name="context"/> is <see langword="null"/>.</exception>
        public IDisposable UseContext(SoapContext context)
        {
            if (context == null)
                throw new ArgumentNullException(nameof(context));
            // Saving the prior value lets nested UseContext scopes restore the outer context
            // rather than clearing it when the inner scope is disposed.
            var previous = AsyncContext.Value;
            AsyncContext.Value = context;
            // Restores the saved value, not just whatever is current, so disposing scopes out of
            // order can reinstate a stale context.
            return new DisposeAction(() => AsyncContext.Value = previous);
        }

        /// <summary>
        /// Establish a login context with the Garvevex Server using the specified credentials.
        /// </summary>
        /// <param name="baseWebServiceAddress">The location of the Garvevex server's SOAP web services (e.g., https://garvevexserver/GarvevexIII/WS/).</param>
        /// <param name="userName">The user account name to authenticate with.</param>
        /// <param name="password">The user account password to authenticate with.</param>
        /// <param name="cancellationToken">A <see cref="CancellationToken"/> on which to monitor for cancellation requests.</param>
        /// <returns>A task that represents the asynchronous operation of establishing a login context.
        /// The value of the <see cref="Task{TResult}.Result"/> parameter contains the SOAP context of the established login.
        /// The value is <see langword="null"/> if no login is required.</returns>
        public async Task<AutoLogoutSoapContext> Login(Uri baseWebServiceAddress, string userName, string password, CancellationToken cancellationToken)
        {
            // Login bodies carry the password, so both request and response are logged at Trace by
            // default to keep them out of ordinary logs.
            return await this.Login(baseWebServiceAddress, userName, password, cancellationToken, LogLevel.Trace, LogLevel.Trace);
        }

        /// <summary>
        /// Establish a login context with the Garvevex Server using the specified credentials.
        /// </summary>
        /// <param name="baseWebServiceAddress">The location of the Garvevex server's SOAP web services (e.g., https://garvevexserver/GarvevexIII/WS/).</param>
        /// <param name="userName">The user account name to authenticate with.</param>
        /// <param name="password">The user account password to authenticate with.</param>
        /// <param name="cancellationToken">A <see cref="CancellationToken"/> on which to monitor for cancellation requests.</param>
        /// <param name="request">The log level to use when logging the body of the SOAP request.</param>
        /// <param name="response">The log level to use when logging the body of the SOAP response.</param>
        /// <returns>A task that represents the asynchronous operation of establishing a login context with the specified credentials. 
        /// The value of the <see cref="Task{TResult}.Result"/> parameter contains the SOAP context of the established login.
        /// The value is <see langword="null"/> if no login is required.</returns>
        public virtual async Task<AutoLogoutSoapContext> Login(Uri baseWebServiceAddress, string userName, string password,
            CancellationToken cancellationToken, LogLevel request, LogLevel response)
        {
            if (userName == null)
                throw new ArgumentNullException(nameof(userName));
            if (password == null)
                throw new ArgumentNullException(nameof(password));

            var loginElement = new XElement(MDM.Soap.GarvevexWebServices.LoginNamespace + "LoginOverSecureConnection",
                new XElement(MDM.Soap.GarvevexWebServices.LoginNamespace + "data",
                    new XElement(MDM.Soap.GarvevexWebServices.LoginNamespace + "Credentials",
                        new XElement(MDM.Soap.GarvevexWebServices.LoginNamespace + "UserName", userName),
                        new XElement(MDM.Soap.GarvevexWebServices.LoginNamespace + "Password", password))));

            // The action name must match the body element name, because the server uses the action
            // header to pick the operation.
            return await Login(baseWebServiceAddress, loginElement, "LoginOverSecureConnection", cancellationToken, request, response).ConfigureAwait(false);
        }

        /// <summary>
        /// Establish a login context with the Garvevex Server using the specified <paramref name="loginElement"/>.
        /// </summary>
        /// <param name="baseWebServiceAddress">The location of the Garvevex server's SOAP web services (e.g., https://garvevexserver/GarvevexIII/WS/).</param>
        /// <param name="loginElement">An <see cref="XElement"/> instance that will be added to the body of the SOAP Login request.</param>
        /// <param name="loginAction">A string representation of the SOAP action, this is used in the SOAP request header. Possible Values: LoginOverSecureConnection | Login</param>
        /// <param name="cancellationToken">A <see cref="CancellationToken"/> on which to monitor for cancellation requests.</param>
        /// <param name="request">The log level to use when logging the body of the SOAP request.</param>
        /// <param name="response">The log level to use when logging the body of the SOAP response.</param>
        /// <returns>A task that represents the asynchronous operation of establishing a login context with the specified <paramref name="loginElement"/>.
        /// The value of the <see cref="Task{TResult}.Result"/> parameter contains the SOAP context of the established login.
        /// The value is <see langword="null"/> if no login is required.</returns>
        protected async Task<AutoLogoutSoapContext> Login(Uri baseWebServiceAddress, XElement loginElement, string loginAction, CancellationToken cancellationToken, 
            LogLevel request, LogLevel response)
        {
            if (baseWebServiceAddress == null)
                throw new ArgumentNullException(nameof(baseWebServiceAddress));

            if (loginElement == null)
                throw new ArgumentNullException(nameof(loginElement));
            
            if (loginAction == null)
                throw new ArgumentNullException(nameof(loginAction));

            // The login request has an empty header because no security token exists yet.
            var envelope = SoapEnvelope.Create(new SoapHeader(new XElement[0]), new SoapBody(new[] { loginElement }), null, null);
            // Uri combination drops the last base segment when the base lacks a trailing slash,
            // e.g. ".../WS" plus this path gives ".../GarvevexIII/Security/LoginService.asmx".
            var serviceEndpointUri = new Uri(baseWebServiceAddress, MDM.Soap.GarvevexWebServices.LoginServiceEndpoint);
            var serviceEndpoint = serviceEndpointUri.ToString();
            try
            {
                var result = await this.Client.Send(serviceEndpoint, envelope, new[] 
                    { new RequestHeader(SoapNames.ActionRequestHeader, MDM.Soap.GarvevexWebServices.LoginActionPrefix + loginAction) }, 
                    cancellationToken, request, response).ConfigureAwait(false);

                // Parsing the response here means a malformed login reply surfaces as a
                // SoapException from the context constructor.
                return new AutoLogoutSoapContext(baseWebServiceAddress, result, Client);
            }
            catch (SoapException ex) when (ex.SoapFault?.FaultString != null)
            {
                // Fault strings may wrap the server message after this prefix; the last occurrence
                // is used so nested exception text does not hide the innermost message.
                const string exceptionPrefix = "Exception: ";
                var faultString = ex.SoapFault.FaultString;

                var errorIndex = faultString.LastIndexOf(exceptionPrefix);

                string errorCode;
                if (errorIndex > -1)
                {
                    // For example "Error. Exception: Invalid Credentials" yields "Invalid
                    // Credentials".
                    errorCode = faultString.Substring(exceptionPrefix.Length + errorIndex);
                }
                else
                {
                    errorCode = faultString;
                }
                // Matching is ordinal-prefix on English server text, so a localized or reworded
                // fault falls through to the rethrow below.
                if (errorCode.StartsWith("User account is locked out.") || 
                    errorCode.StartsWith("Number of invalid login attempts has been reached. User account is now locked out."))
                {
                    throw new AccountLockedOutException(ex.SoapFault.FaultString, ex);
                }

                if (errorCode.StartsWith("Invalid Credentials"))
                {
                    throw new InvalidCredentialsException(ex.SoapFault.FaultString, ex);
                }

                if (errorCode.StartsWith("Must Change Password."))
                {
                    throw new PasswordExpiredException(ex.SoapFault.FaultString, ex);
                }

                // Unrecognized faults are rethrown unchanged so callers still see the original
                // SoapException.
                throw;
            }
        }
        
        /// <summary>
        /// Sends <paramref name="envelope"/> using the underling <see cref="Client"/>, merging in the <see cref="SoapContext"/>'s authentication headers into the request.
        /// </summary>
        /// <param name="serviceEndpoint">The web-service location to which the <paramref name="envelope"/> should be sent.</param>
        /// <param name="envelope">A <see cref="SoapEnvelope"/> representing the data to be sent to the SOAP service.</param>
        /// <param name="requestHeaders">An <see cref="IEnumerable{RequestHeader}"/> containing the request headers to send with the request.</param>
        /// <param name="cancellationToken">A <see cref="CancellationToken"/> on which to monitor for cancellation requests.</param>
        /// <returns>A task that repesents the asynchronous operation of sending a SOAP request.</returns>
        public async Task<XDocument> Send(string serviceEndpoint, SoapEnvelope envelope, IEnumerable<RequestHeader> requestHeaders, CancellationToken cancellationToken)
        {
            return await Send(serviceEndpoint, envelope, requestHeaders, cancellationToken, LogLevel.Information, LogLevel.Information)
                .ConfigureAwait(false);
        }

        /// <summary>
        /// Sends <paramref name="envelope"/> using the underling <see cref="Client"/>, merging in the <see cref="SoapContext"/>'s authentication headers into the request.
        /// </summary>
        /// <param name="serviceEndpoint">The web-service location to which the <paramref name="envelope"/> should be sent.</param>
        /// <param name="envelope">A <see cref="SoapEnvelope"/> representing the data to be sent to the SOAP service.</param>
        /// <param name="requestHeaders">An <see cref="IEnumerable{RequestHeader}"/> containing the request headers to send with the request.</param>
        /// <param name="cancellationToken">A <see cref="CancellationToken"/> on which to monitor for cancellation requests.</param>
        /// <param name="requestLogLevel">The log level to use when logging the body of the SOAP request.</param>
        /// <param name="responseLogLevel">The log level to use when logging the body of the SOAP response.</param>
        /// <returns>A task that repesents the asynchronous operation of sending a SOAP request.</returns>
        public async Task<XDocument> Send(string serviceEndpoint, SoapEnvelope envelope, IEnumerable<RequestHeader> requestHeaders, CancellationToken cancellationToken,
            LogLevel? requestLogLevel, LogLevel? responseLogLevel)
        {
            if (serviceEndpoint == null)
                throw new ArgumentNullException(nameof(serviceEndpoint));

            // Resolves the endpoint against the current context's base address, so this overload
            // throws InvalidOperationException when no context is in scope.
            var serviceEndpointUri = new Uri(SoapContext.BaseWebServiceAddress, serviceEndpoint);

            return await Send(serviceEndpointUri, envelope, requestHeaders, cancellationToken, requestLogLevel, responseLogLevel).ConfigureAwait(false);
        }

        /// <summary>
        /// Sends <paramref name="envelope"/> using the underling <see cref="Client"/>, merging in the <see cref="SoapContext"/>'s authentication headers into the request.
        /// </summary>
        /// <param name="serviceEndpointUri">The URI location of a valid SOAP service to send the envelope to.</param>
        /// <param name="envelope">A <see cref="SoapEnvelope"/> representing the data to be sent to the SOAP service.</param>
        /// <param name="requestHeaders">An <see cref="IEnumerable{RequestHeader}"/> containing the request headers to send with the request.</param>
        /// <param name="cancellationToken">A <see cref="CancellationToken"/> on which to monitor for cancellation requests.</param>
        /// <param name="requestLogLevel">The log level to use when logging the body of the SOAP request.</param>
        /// <param name="responseLogLevel">The log level to use when logging the body of the SOAP response.</param>
        /// <returns>A task that repesents the asynchronous operation of sending a SOAP request.</returns>
        public async Task<XDocument> Send(Uri serviceEndpointUri, SoapEnvelope envelope, IEnumerable<RequestHeader> requestHeaders, 
            CancellationToken cancellationToken, LogLevel? requestLogLevel, LogLevel? responseLogLevel)
        {
            if (serviceEndpointUri == null)
                throw new ArgumentNullException(nameof(serviceEndpointUri));

            // The extra Warning level is passed to the client in addition to the request and
            // response levels.
            return await Client.Send(serviceEndpointUri.ToString(), envelope, requestHeaders, cancellationToken, requestLogLevel, responseLogLevel,
                    LogLevel.Warning)
                .ConfigureAwait(false);
        }

        /// <summary>
        /// Constructs a <see cref="SoapHeader"/> based on the current context, ready to be used with a request whose body is <paramref name="body"/>.
        /// </summary>
        /// <param name="namespaceUri">The Xml Namespace of the SOAP operation.</param>
        /// <param name="body">A <see cref="XElement"/> representing the root element of the SOAP Body.</param>
        /// <returns>A <see cref="SoapHeader"/> appropriate for use in the specified context.</returns>
        public SoapHeader GetSoapHeader(XNamespace namespaceUri, XElement body)
        {
            return new SoapHeader(GetSoapHeaderContents(namespaceUri, body));
        }

        /// <summary>
        /// Iterator method: the argument checks and the SoapContext lookup run only when the header
        /// is enumerated, not when GetSoapHeader is called.
        /// </summary>
        IEnumerable<XElement> GetSoapHeaderContents(XNamespace namespaceUri, XElement body)
        {
            if (namespaceUri == null)
                throw new ArgumentNullException(nameof(namespaceUri));
            if (body == null)
                throw new ArgumentNullException(nameof(body));

            // Extensions are emitted before the login result, so derived additions always precede
            // the authentication element.
            foreach (var extra in GetSoapHeaderExtensions(body))
                yield return extra;

            // The security token travels in the header of every authenticated request, built from
            // whatever context is current at enumeration time.
            yield return
                new LoginResult(namespaceUri.NamespaceName, SoapContext.SecurityToken, new LoginUser(SoapContext.UserId, SoapContext.UserName))
                    .ToXml();
        }

        /// <summary>
        /// Derived classes can inject additional <see cref="XElement"/>s into the SOAP envelope.
        /// </summary>
        /// <param name="body">A <see cref="XElement"/> representing the root element of the SOAP Body.</param>
        /// <returns>An sequence of <see cref="XElement"/>s to include in the SOAP envelope.</returns>
        protected internal virtual IEnumerable<XElement> GetSoapHeaderExtensions(XElement body)
        {
            return Enumerable.Empty<XElement>();
        }

        /// <summary>
        /// Returns the base web service address that would be used to access SOAP services on a specific local computer (over HTTPS and the default port).
        /// </summary>
        /// <param name="hostName">A string that contains a valid DNS host name, IPv4 dotted address, or IPv6 address.</param>
        /// <returns>A <see cref="Uri"/> that contains the base web service address of SOAP services on the local host using the HTTPS protocol and the default port.</returns>
        /// <remarks>
        /// This method only formats a URI; it does not actually check to see if a valid SOAP service is running on the host.
        /// </remarks>
        public static Uri CreateHttpsWebServicePrefix(string hostName)
        {
            return CreateHttpsWebServicePrefix(hostName, 443);
        }

        /// <summary>
        /// Returns a base web service address that would be used to access SOAP services on a specific local computer (over HTTPS).
        /// </summary>
        /// <param name="hostName">A string that contains a valid DNS host name, IPv4 dotted address, or IPv6 address.</param>
        /// <param name="port">The port to use when connecting to the host.</param>
        /// <returns>A <see cref="Uri"/> that contains the base web service address of SOAP services on the specified host and port using the HTTPS protocol.</returns>
        /// <remarks>
        /// This method only formats a URI; it does not actually check to see if a valid SOAP service is running on the host.
        /// </remarks>
        public static Uri CreateHttpsWebServicePrefix(string hostName, ushort port)
        {
            if (hostName == null)
                throw new ArgumentNullException(nameof(hostName));
            // Rejects "host:port" forms; this also rejects IPv6 literals, since they contain
            // colons.
            if (hostName.Contains(":"))
                throw new ArgumentException("Specify port as a parameter, not as part of the hostName string", nameof(hostName));

            // Uri.CheckHostName returns Unknown for empty or malformed names, so an empty string
            // is rejected here.
            if (Uri.CheckHostName(hostName) == UriHostNameType.Unknown)
                throw new ArgumentException("Invalid host name", nameof(hostName));

            // Omitting the default HTTPS port keeps the URI in its canonical form.
            if (port == 443)
                return new Uri("https://" + hostName + "/GarvevexIII/WS/");

            return new Uri($"https://{hostName}:{port}/GarvevexIII/WS/");
        }

        protected override void PostHandlers(Switchboard.Bus bus)
        {
            // The base handlers are registered first, then every handler in the assembly that
            // holds GarvevexReference.
            base.PostHandlers(bus);
            bus.RegisterAssembly(typeof(GarvevexReference).Assembly);
        }
    }
}
