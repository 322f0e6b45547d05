/*
 * Rebuilds a URL on the given port, using http when that port equals the non-secure port and https
 * otherwise; port 8080 with non-secure port 8080 gives http.
 */
using System;

namespace Garvevex.Components.Utilities
{
    public static class UrlUtility
    {
        public static string FormatUrl(string requestUrl, int port, int nonSecurePort)
        {
            UriBuilder builder = new UriBuilder(requestUrl)
            {
                Scheme = GetHttpScheme(port, nonSecurePort),
                Port = port
            };

            return builder.ToString();
        }

        private static string GetHttpScheme(int port, int nonSecurePort)
        {
            return port == nonSecurePort ? Uri.UriSchemeHttp : Uri.UriSchemeHttps;
        }
    }
}
