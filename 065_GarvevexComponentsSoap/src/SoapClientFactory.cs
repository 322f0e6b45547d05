using Microsoft.Extensions.Logging;
using System.Net.Http;

namespace Garvevex.Components.Soap
{
    /// <summary>
    /// Implements an <see cref="ISoapClientFactory" /> that can create instances of <see cref="SoapClient" /> for a given webServiceUri.
    /// </summary>
    public class SoapClientFactory : ISoapClientFactory
    {
        /// <summary>
        /// Shared by every client this factory creates; null yields clients that do not log.
        /// </summary>
        private readonly ILogger? _logger;

        /// <summary>
        /// Creates an instance of <see cref="SoapClientFactory" /> with the specified logger.
        /// </summary>
        /// <param name="logger">An <see cref="ILogger" /> to use for any <see cref="ISoapClient" /> created by this instance of <see cref="SoapClientFactory" />.</param>
        public SoapClientFactory(ILogger? logger)
        {
            _logger = logger;
        }

        /// <summary>
        /// Default constructor that creates an instance of <see cref="SoapClientFactory" /> without a logger.
        /// </summary>
        public SoapClientFactory() : this(null) { }

        /// <inheritdoc />
        public ISoapClient CreateClient(HttpClient httpClient)
        {
            // Without a URL, sends that do not pass one post to the HttpClient's base address.
            return new SoapClient(httpClient, _logger);
        }

        /// <inheritdoc />
        public ISoapClient CreateClient(string webServiceUrl, HttpClient httpClient)
        {
            return new SoapClient(webServiceUrl, httpClient, _logger);
        }
    }
}
