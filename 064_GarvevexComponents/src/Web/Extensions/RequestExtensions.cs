using System;
using System.IO;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Text;
using System.Threading.Tasks;
using Garvevex.Components.Models;
using Garvevex.Components.Web.Constants;
using Garvevex.Components.Web.Exceptions;
using Newtonsoft.Json;

namespace Garvevex.Components.Web.Extensions
{
    /// <summary>
    /// Provides extension methods for <see cref="HttpRequestMessage" />.
    /// </summary>
    public static class RequestExtensions
    {
        /// <summary>
        /// Gets the details of the specified request.
        /// </summary>
        /// <param name="request">The request.</param>
        /// <returns>The request details.</returns>
        public static async Task<string> GetDetailsAsync(this HttpRequestMessage request)
        {
            StringBuilder details = new StringBuilder();

            // A null request is tolerated: each line is still written, with an empty value.
            details.AppendLine($"Request URI: {request?.RequestUri}");
            details.AppendLine($"Request Method: {request?.Method}");
            // GetContentAsync is an extension method, so calling it on a null request is allowed
            // and yields null.
            details.AppendLine($"Request Content: {await request.GetContentAsync()}");

            return details.ToString();
        }

        /// <summary>
        /// Gets the content of the specified request.
        /// </summary>
        /// <param name="request">The request.</param>
        /// <returns>The request content.</returns>
        public static async Task<string> GetContentAsync(this HttpRequestMessage request)
        {
            return request?.Content == null ? null : await request.Content.ReadAsStringAsync();
        }

        /// <summary>
        /// Adds an authorization <see cref="AuthenticationHeaderValue" /> with the specified <see cref="SecureToken" /> to the
        /// specified <see cref="HttpRequestMessage" />.
        /// </summary>
        /// <param name="request">The request.</param>
        /// <param name="token">The token.</param>
        /// <returns>The request.</returns>
        /// <exception cref="WebException">
        /// If the token is <see langword="null" />.
        /// </exception>
        public static HttpRequestMessage AddAuthorization(this HttpRequestMessage request, SecureToken token)
        {
            if (token == null)
                throw new WebException(WebErrors.EmptyToken);

            // Replaces any existing Authorization header; the request must not be null. The token
            // value carries no scheme, since SecureToken.Create strips it, so the header reads
            // "Bearer abc".
            request.Headers.Authorization = new AuthenticationHeaderValue
            (
                WebValues.BearerTokenScheme,
                token.Value
            );

            // Returns the same instance so calls can be chained, e.g.
            // request.AddAuthorization(token).AddJsonContent(body).
            return request;
        }

        /// <summary>
        /// Adds a JSON <see cref="StringContent" /> with the serialized <paramref name="content" /> to the specified
        /// <see cref="HttpRequestMessage" />.
        /// </summary>
        /// <param name="request">The request.</param>
        /// <param name="content">The content.</param>
        /// <returns>The request.</returns>
        public static HttpRequestMessage AddJsonContent<T>(this HttpRequestMessage request, T content) where T : class
        {
            // A null content leaves any existing Content unchanged. Serialization uses Json.NET
            // defaults, not the camelCase and floating-point settings of BaseController responses.
            if (content != null)
                request.Content = new StringContent(JsonConvert.SerializeObject(content), Encoding.UTF8, WebValues.AppJsonMediaType);

            return request;
        }

        /// <summary>
        /// Gets the body as a string using the specified <see cref="Encoding"/>.
        /// </summary>
        /// <param name="request">The request.</param>
        /// <param name="encoding">The encoding.</param>
        /// <returns>The body.</returns>
        /// <exception cref="WebException">If the encoding is <see langword="null" />.</exception>
        public static async Task<string> GetBodyAsStringAsync(this HttpRequestMessage request, Encoding encoding)
        {
            if (encoding == null)
                throw new WebException(WebErrors.EmptyEncoding);

            StreamReader reader = null;

            try
            {
                // request.Content must not be null here.
                Stream contentStream = await request.Content.ReadAsStreamAsync();
                // This StreamReader constructor also detects a byte-order mark, which then
                // overrides the given encoding.
                reader = new StreamReader(contentStream, encoding);

                return await reader.ReadToEndAsync();
            }
            finally
            {
                // Disposing the reader also disposes the content stream it wraps.
                reader?.Dispose();
            }
        }

        /// <summary>
        /// Gets the body as a string using <see cref="Encoding.UTF8"/>.
        /// </summary>
        /// <param name="request">The request.</param>
        /// <returns>The body.</returns>
        public static async Task<string> GetBodyAsStringAsync(this HttpRequestMessage request)
        {
            return await request.GetBodyAsStringAsync(Encoding.UTF8);
        }
    }
}
