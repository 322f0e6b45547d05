using System;
using System.Threading.Tasks;
using Microsoft.Extensions.Logging;
using System.Net.Http;
using System.Threading;
using System.Text.RegularExpressions;
using System.Collections.Generic;
using System.Text;
using System.Xml.Linq;
using Garvevex.Components.Web.Extensions;
using Garvevex.Components.Soap.Components;
using Garvevex.Components.Soap.Constants;
using Garvevex.Components.Soap.Containers;
using Garvevex.Components.Soap.Containers.Faults;
using Garvevex.Components.Soap.Utilities;

namespace Garvevex.Components.Soap
{
    /// <summary>
    /// The definition of a SOAP Client.
    /// </summary>
    public class SoapClient : ISoapClient
    {
        /// <summary>
        /// The logger may be null; every log call below uses the null-conditional operator, so a
        /// client without a logger sends requests without logging.
        /// </summary>
        private readonly ILogger logger;
        private readonly HttpClient client;
        private readonly string _webServiceUrl;
        private readonly Encoding requestEncoding = Encoding.UTF8;
        private LogLevel _defaultRequestLogLevel = LogLevel.Information;
        private LogLevel _defaultReceiveLogLevel = LogLevel.Information;
        private LogLevel _defaultExceptionLogLevel = LogLevel.Error;

        /// <summary>
        /// Per-async-flow overrides set by UseLogging; a null value falls back to the matching
        /// default level, so each override is independent of the others.
        /// </summary>
        private readonly AsyncLocal<LogLevel?> _asyncRequestLogLevel = new AsyncLocal<LogLevel?>();
        private readonly AsyncLocal<LogLevel?> _asyncReceiveLogLevel = new AsyncLocal<LogLevel?>();
        private readonly AsyncLocal<LogLevel?> _asyncExceptionLogLevel = new AsyncLocal<LogLevel?>();

        /// <summary>
        /// Gets or sets the XML serialization options to apply when logging requests, responses, and exceptions.
        /// Default is <see cref="SaveOptions.DisableFormatting"/>.
        /// </summary>
        public SaveOptions XmlSerializationOptions { get; set; } = SaveOptions.DisableFormatting;

        /// <summary>
        /// Initializes a new instance of the <see cref="SoapClient"/> class.
        /// </summary>
        /// <param name="webServiceUrl">The URL of the Web Service.</param>
        /// <param name="client">A custom-configured <see cref="HttpClient"/>.</param>
        /// <param name="logger">An <see cref="ILogger" /> to use for this instance of <see cref="SoapClient" />.</param>
        public SoapClient(string? webServiceUrl, HttpClient client, ILogger? logger)
        {
            this.logger = logger;
            _webServiceUrl = webServiceUrl;
            this.client = client;
            // Only fills in a base address when none is set, so a caller-configured HttpClient
            // keeps its own base address.
            if (this.client.BaseAddress is null)
            {
                this.client.BaseAddress = new Uri(GarvevexSoap.DefaultBaseWebServiceUrl);
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SoapClient"/> class.
        /// </summary>
        /// <param name="webServiceUrl">The URL of the Web Service.</param>
        /// <param name="client">A custom-configured <see cref="HttpClient"/>.</param>
        public SoapClient(string? webServiceUrl, HttpClient client) : this(webServiceUrl, client, logger: null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SoapClient"/> class.
        /// </summary>
        /// <param name="client">A custom-configured <see cref="HttpClient"/>.</param>
        public SoapClient(HttpClient client) : this(webServiceUrl: null, client, logger: null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SoapClient"/> class.
        /// </summary>
        /// <param name="client">A custom-configured <see cref="HttpClient"/>.</param>
        /// <param name="logger">An <see cref="ILogger" /> to use for this instance of <see cref="SoapClient" />.</param>
        public SoapClient(HttpClient client, ILogger? logger) : this(webServiceUrl: null, client, logger)
        {
        }

        /// <inheritdoc/>
        public LogLevel RequestLogLevel => _asyncRequestLogLevel.Value ?? _defaultRequestLogLevel;
        /// <inheritdoc/>
        public LogLevel ReceiveLogLevel => _asyncReceiveLogLevel.Value ?? _defaultReceiveLogLevel;
        /// <inheritdoc/>
        public LogLevel ExceptionLogLevel => _asyncExceptionLogLevel.Value ?? _defaultExceptionLogLevel;

        /// <inheritdoc/>
        public void UseDefaultLogging(LogLevel request = LogLevel.Information, LogLevel receive = LogLevel.Information, LogLevel exception = LogLevel.Error)
        {
            // Validation runs before any field is assigned, so a rejected call leaves all three
            // defaults unchanged.
            CheckForNoneLevel(request, receive, exception);
            _defaultRequestLogLevel = request;
            _defaultReceiveLogLevel = receive;
            _defaultExceptionLogLevel = exception;
        }

        /// <summary>
        /// Null arguments pass this check, because null means "no override" in UseLogging.
        /// </summary>
        private void CheckForNoneLevel(LogLevel? request, LogLevel? receive, LogLevel? exception)
        {
            if (request == LogLevel.None) throw new ArgumentOutOfRangeException("request was LogLevel.None which is not a valid level for logging.");
            if (receive == LogLevel.None) throw new ArgumentOutOfRangeException("receive was LogLevel.None which is not a valid level for logging.");
            if (exception == LogLevel.None) throw new ArgumentOutOfRangeException("exception was LogLevel.None which is not a valid level for logging.");
        }

        /// <inheritdoc/>
        public IDisposable UseLogging(LogLevel? request, LogLevel? receive, LogLevel? exception)
        {
            CheckForNoneLevel(request, receive, exception);
            // The previous values are captured so nested scopes restore the outer scope's levels
            // on dispose instead of clearing them.
            var previousRequestLevel = _asyncRequestLogLevel.Value;
            var previousReceiveLevel = _asyncReceiveLogLevel.Value;
            var previousExceptionLevel = _asyncExceptionLogLevel.Value;
            _asyncRequestLogLevel.Value = request;
            _asyncReceiveLogLevel.Value = receive;
            _asyncExceptionLogLevel.Value = exception;
            // Disposing restores the captured levels in the current async flow; because AsyncLocal
            // values flow into child tasks, an override set here is seen by awaited calls but not
            // by unrelated concurrent sends.
            return new DisposeAction(() => {
                _asyncRequestLogLevel.Value = previousRequestLevel;
                _asyncReceiveLogLevel.Value = previousReceiveLevel;
                _asyncExceptionLogLevel.Value = previousExceptionLevel;
            });
        }

        /// <inheritdoc/>
        public async Task<XDocument> Send(SoapEnvelope envelope, IEnumerable<RequestHeader> headers)
        {
            return await Send(_webServiceUrl, envelope, headers, default);
        }

        /// <inheritdoc/>
        public async Task<XDocument> Send(SoapEnvelope envelope, IEnumerable<RequestHeader> headers, CancellationToken? cancellationToken)
        {
            return await Send(_webServiceUrl, envelope, headers, cancellationToken);
        }

        /// <inheritdoc/>
        public async Task<XDocument> Send(SoapEnvelope envelope, IEnumerable<RequestHeader> headers, CancellationToken? cancellationToken, LogLevel? request, LogLevel? receive, LogLevel? exception)
        {
            // The scope stays open until the awaited send completes, so request, receive and fault
            // logging all use the override levels.
            using (UseLogging(request, receive, exception))
            {
                return await Send(_webServiceUrl, envelope, headers, cancellationToken);
            }
        }

        /// <inheritdoc/>
        public async Task<XDocument> Send(string webServiceUrl, SoapEnvelope envelope, IEnumerable<RequestHeader> headers)
        {
            return await Send(webServiceUrl, envelope, headers, default);
        }

        /// <inheritdoc/>
        public async Task<XDocument> Send(string webServiceUrl, SoapEnvelope envelope, IEnumerable<RequestHeader> headers, CancellationToken? cancellationToken, LogLevel? request, LogLevel? receive)
        {
            return await Send(webServiceUrl, envelope, headers, cancellationToken, request, receive, null);
        }

        /// <inheritdoc/>
        public async Task<XDocument> Send(string webServiceUrl, SoapEnvelope envelope, IEnumerable<RequestHeader> headers, CancellationToken? cancellationToken, LogLevel? request, LogLevel? receive, LogLevel? exception)
        {
            using (UseLogging(request, receive, exception))
            {
                return await Send(webServiceUrl, envelope, headers, cancellationToken);
            }
        }

        /// <inheritdoc/>
        public async Task<XDocument> Send(string webServiceUrl, SoapEnvelope envelope, IEnumerable<RequestHeader> headers, CancellationToken? cancellationToken)
        {
            var document = new XDocument(new XDeclaration(SoapValues.XmlVersion10, requestEncoding.WebName, SoapValues.XmlStandaloneNo), envelope.ToXml());

            // ToString omits the XML declaration, so it is prepended by hand so the posted body
            // carries the version, encoding and standalone values.
            var request = document.Declaration + document.ToString(SaveOptions.DisableFormatting);

            // Only the body is logged, not the full envelope or its header, at the current request
            // level.
            logger?.Log(RequestLogLevel, envelope.Body.ToXml(envelope.Namespace.Uri).ToString(XmlSerializationOptions));

            var requestMessage = new HttpRequestMessage(HttpMethod.Post, webServiceUrl)
            {
                Content = new StringContent(request, requestEncoding, SoapValues.TextXmlMediaType)
            };

            // Headers are added in the given order; Headers.Add throws for names that belong on
            // the content, such as Content-Type, or for an invalid value.
            foreach (var requestHeader in headers)
            {
                requestMessage.Headers.Add(requestHeader.Name, requestHeader.Value);
            }

            var response = await client.SendAsync(requestMessage, cancellationToken ?? CancellationToken.None);
            // Escapes any ampersand that does not start one of the listed entity references or a
            // numeric character reference, so a
            // response with bare ampersands can still be parsed. For example "a & b" becomes "a
            // &amp; b" while "&lt;" is kept.
            var escapedTextResponse = Regex.Replace(await response.GetContentAsync(), "&(?!(amp|apos|quot|lt|gt|#[0-9]+|#x[0-9a-fA-F]+);)", "&amp;");

            // A response that is not well-formed XML yields null rather than an exception, so the
            // fault and status checks below still run.
            XDocument? xmlResponse = XmlHelper.TryParseXml(escapedTextResponse, out XDocument? doc) ? doc : null;

            var xmlResponseContent = xmlResponse?.ToString(XmlSerializationOptions);

            // The fault check comes before the status check, so a fault returned with an error
            // status raises the detailed fault rather than the generic error.
            if (SoapFault.TryCreate(xmlResponse, out var fault))
            {
                logger?.Log(ExceptionLogLevel, xmlResponseContent);

                throw new SoapException(fault);
            }

            // A non-success status without a parseable fault raises the generic error, even if the
            // body held other XML.
            if (!response.IsSuccessStatusCode)
            {
                logger?.Log(ExceptionLogLevel, xmlResponseContent);

                throw new SoapException(SoapErrors.EmptyXmlDocument);
            }

            logger?.Log(ReceiveLogLevel, xmlResponseContent);

            // This can be null when a successful response was not XML.
            return xmlResponse;
        }
    }
}
