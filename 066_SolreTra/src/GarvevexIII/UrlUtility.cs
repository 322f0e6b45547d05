/*
 * Rewrites a URL's scheme and port. The scheme is http when the port equals the non-secure port
 * and https otherwise, and host, path and query come from the request URL.
 */
using System;

namespace SolreTra.GarvevexIII
{
    public class UrlUtility
    {
        public static string FormatUrl(string requestUrl, int port, int nonSecurePort)
        {
            UriBuilder builder = new UriBuilder(requestUrl);
            builder.Scheme = GetHttpScheme(port, nonSecurePort);
            builder.Port = port;
            return builder.ToString();
        }

        private static string GetHttpScheme(int port, int nonSecurePort)
        {
            // With nonSecurePort 8080, port 8080 gives an http URL on 8080, while port 8443 gives
            // an https URL on 8443.
            if (port == nonSecurePort)
            {
                return Uri.UriSchemeHttp;
            }

            return Uri.UriSchemeHttps;
        }
    }
}
