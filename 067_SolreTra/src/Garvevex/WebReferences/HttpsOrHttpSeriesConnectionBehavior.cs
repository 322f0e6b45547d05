/*
 * Decides a host's scheme by requesting the properties file over https first and, only if that
 * fails, over http, one after the other on the calling thread. The first request answering 200 OK
 * yields a perishable ConnectionEntry with that scheme and the scheme's default port. If both
 * fail, null is returned and the base class leaves the request URI unchanged. With the server
 * unreachable, detection can take about 20 seconds.
 */
using SolreTra.Garvevex.Logging;
using System;
using System.Diagnostics;
using System.Net;
using System.Net.Security;
using System.Security.Cryptography.X509Certificates;

namespace SolreTra.Garvevex.WebReferences
{
	internal sealed class HttpsOrHttpSeriesConnectionBehavior : HttpsOrHttpDefaultConnectionBehavior
	{
        private ILog log = LogFactory.getInstance();
        public override ConnectionEntry DetectConnectionScheme(string host)
		{
            const string propertiesPath = "localhost/garvevex/com/jalberio/garvevex/GarvevexProperties.properties";

            var uriBuilder = new UriBuilder("https://" + propertiesPath) { Host = host };
            if (TryHttpWebRequest(uriBuilder.Uri))
            {
                return new ConnectionEntry(uriBuilder.Uri);
            }

            uriBuilder = new UriBuilder("http://" + propertiesPath) { Host = host };
            if (TryHttpWebRequest(uriBuilder.Uri))
            {
                return new ConnectionEntry(uriBuilder.Uri);
            }

			return null;
		}
        /// <summary>
        /// Accepts a certificate that has policy errors only when the sender is an HttpWebRequest
        /// whose path contains the properties file name, compared in lower case. Errors on any
        /// other path are rejected.
        /// </summary>
        private Boolean HttpsGarvevexPropsCertificateValidationCallback(object sender, X509Certificate cert, X509Chain chain, SslPolicyErrors errors)
        {

            // if no policy error, trust it
            if (errors == SslPolicyErrors.None)
                return true;

            // check if it a HttpWebRequest
            if (!(sender is HttpWebRequest))
                return false;

            bool retval;
            try
            {
                // check if properties file
                retval = ((HttpWebRequest)sender).Address.AbsolutePath.ToLower().Contains("garvevexproperties.properties");
            }
            catch (Exception)
            {                
                retval = false;
            }
            return retval;
		}

	    private bool TryHttpWebRequest(Uri uri)
        {
            var scheme = uri.Scheme;
            var stopWatch = Stopwatch.StartNew();

            try
            {
                log.Write(Level.INFO, string.Format("TryHttpWebRequest : {0}", uri));
                var request = (HttpWebRequest)WebRequest.Create(uri);
                request.Timeout = 10000;
                request.ReadWriteTimeout = 10000;
                // Set on this request only, so this certificate check applies to the probe and not
                // to other requests.
                request.ServerCertificateValidationCallback = HttpsGarvevexPropsCertificateValidationCallback;

                // GetResponse throws for most error statuses, which the catch logs at INFO and
                // treats as a failure. A success status other than 200 also returns false.
                using (var response = (HttpWebResponse)request.GetResponse())
                {
                    if (response.StatusCode == HttpStatusCode.OK)
                    {
                        return true;
                    }
                }
            }
            catch (Exception exception)
            {
                log.Write(Level.INFO, string.Format("{0} : {1:N0}ms : {2} ({3})", scheme, stopWatch.ElapsedMilliseconds, exception.Message, uri));
            }
            return false;
        }
    }
} 
