using System.Net.Http;
using System.Text;
using System.Threading.Tasks;

namespace Garvevex.Components.Web.Extensions
{
    /// <summary>
    /// Provides extension methods for <see cref="HttpResponseMessage" />.
    /// </summary>
    public static class ResponseExtensions
    {
        /// <summary>
        /// Gets the details of the specified response.
        /// </summary>
        /// <param name="response">The response.</param>
        /// <returns>The response details.</returns>
        public static async Task<string> GetDetailsAsync(this HttpResponseMessage response)
        {
            StringBuilder details = new StringBuilder();

            // A null response is tolerated: each line is still written with an empty value.
            // GetContentAsync is an extension method and returns null for it.
            details.AppendLine($"Response Status Code: {response?.StatusCode}");
            details.AppendLine("Response Reason Phrase: " + response?.ReasonPhrase);
            details.AppendLine("Response Content: " + await response.GetContentAsync());

            return details.ToString();
        }

        /// <summary>
        /// Gets the content of the specified response.
        /// </summary>
        /// <param name="response">The response.</param>
        /// <returns>The response content.</returns>
        public static async Task<string> GetContentAsync(this HttpResponseMessage response)
        {
            // Null content yields null rather than an empty string.
            return response?.Content == null ? null : await response.Content.ReadAsStringAsync();
        }
    }
}
