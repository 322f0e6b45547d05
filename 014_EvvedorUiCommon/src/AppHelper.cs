/*
 * Static helpers for the UI layer: string and http/https URI checks, three connectivity probes,
 * TLS protocol adjustment, and file-name cleanup. The probes are the network-interface scan, a
 * WebClient download through an optional proxy, and ICMP ping. The probes turn exceptions into a
 * false result, except that CheckProxyStatus returns true for an HTTP 407 reply. CheckProxyStatus
 * and SetProtocolType change the process-wide ServicePointManager.SecurityProtocol, which every
 * later request in the process then uses.
 */
using System;
using System.Linq;
using System.Net;
using System.Net.NetworkInformation;
using System.Text;
using System.Text.RegularExpressions;

namespace Evvedor.Ui.Common
{
    public static class AppHelper
    {
        /// <summary>
        /// Check for non empty string
        /// </summary>
        /// <param name="value">string</param>
        /// <returns>bool</returns>
        public static bool HasValue(this string value)
        {
            // Null, empty and whitespace-only strings all give false, so "  " counts as no value;
            // as an extension it can be called on a null reference.
            return !string.IsNullOrWhiteSpace(value);
        }

        /// <summary>
        /// Check for URI
        /// </summary>
        /// <param name="uri">string</param>
        /// <returns>bool</returns>
        public static bool IsValidUri(this string uri)
        {
            if (!HasValue(uri))
            {
                return false;
            }

            // Absolute makes TryCreate reject a relative string, so Scheme is only read on an
            // absolute Uri and a non-absolute input returns false.
            return Uri.TryCreate(uri, UriKind.Absolute, out Uri uriResult)
                && (uriResult.Scheme == Uri.UriSchemeHttp || uriResult.Scheme == Uri.UriSchemeHttps);
        }

        /// <summary>
        /// Check whether internet is connected
        /// </summary>
        /// <returns>bool</returns>
        public static bool IsInternetConnected()
        {
            try
            {
                // GetIsNetworkAvailable is a quick gate before the per-interface scan; no remote
                // host is contacted here.
                if (NetworkInterface.GetIsNetworkAvailable())
                {
                    // An interface counts only if it is up, is neither loopback nor tunnel, and
                    // has both received and sent at least one IPv4 byte, so an idle adapter that
                    // is up still gives false.
                    return NetworkInterface.GetAllNetworkInterfaces()
                       .Where(face => face.OperationalStatus == OperationalStatus.Up)
                       .Where(face => face.NetworkInterfaceType != NetworkInterfaceType.Loopback && face.NetworkInterfaceType != NetworkInterfaceType.Tunnel)
                       .Select(face => face.GetIPv4Statistics())
                       .Any(statistics => statistics.BytesReceived > 0 && statistics.BytesSent > 0);
                }

                return false;
            }
            catch
            {
                // If any unknow issue occured then return false.
                return false;
            }
        }

        /// <summary>
        /// Method for Proxy setting.
        /// </summary>
        /// <param name="WebURL">string</param>
        /// <param name="proxyHostUrl">string</param>
        /// <param name="proxyCredentials">ICredentials</param>
        /// <param name="IsProxyRequired">bool</param>
        public static bool CheckProxyStatus(string WebURL, string proxyHostUrl, ICredentials proxyCredentials, bool IsProxyRequired)
        {
            try
            {
                using (WebClient client = new WebClient { Encoding = Encoding.UTF8 })
                {
                    // The OR adds TLS 1.2 while keeping any protocols already enabled, and the
                    // change persists for the whole process.
                    ServicePointManager.SecurityProtocol |= SecurityProtocolType.Tls12;

                    if (IsProxyRequired)
                    {
                        WebProxy proxy = new WebProxy();
                        // A null or malformed proxyHostUrl throws here; that exception is not a
                        // WebException, so the cast in the catch fails and the method returns
                        // false.
                        proxy.Address = new Uri(proxyHostUrl);
                        client.Proxy = proxy;

                        if (proxyCredentials != null)
                        {
                            proxy.Credentials = proxyCredentials;
                        }
                    }

                    // A reply with a blank body is not treated as success and falls through to the
                    // final false.
                    if (!string.IsNullOrWhiteSpace(client.DownloadString(WebURL)))
                    {
                        return true;
                    }
                }
            }
            catch (Exception webex)
            {
                try
                {
                    // Only a WebException carrying an HTTP response gets past this line; other
                    // exceptions fail the cast, and a WebException with no response throws on the
                    // null, both landing in the inner catch.
                    var response = (HttpWebResponse)((WebException)webex).Response;

                    // A 407 means the proxy itself answered and only rejected the credentials, so
                    // the route is counted as reachable.
                    if (response.StatusCode == HttpStatusCode.ProxyAuthenticationRequired)
                    {
                        return true;
                    }
                }
                catch (Exception)
                {
                    return false;
                }
            }

            return false;
        }

        /// <summary>
        /// Method for check Download URL status
        /// </summary>
        /// <param name="serverAddress">server address</param>
        /// <param name="PingAmount">provides ping amount</param>
        /// <param name="TimeOut">Provides time out</param>
        /// <returns>returns true or false</returns>
        public static bool CheckPingStatus(string serverAddress, int PingAmount, int TimeOut)
        {
            bool isReachable = false;

            try
            {
                double failedPackets = 0;
                byte[] buffer = new byte[32];

                Ping pingSender = new Ping();

                // UriBuilder accepts a bare host such as "server" as well as a full URL; only the
                // host part is used, since ICMP has no port.
                Uri uri = new UriBuilder(serverAddress).Uri;
                IPAddress[] hostAddresses = Dns.GetHostAddresses(uri.Host);
                // Only the first DNS result is pinged; an empty result throws and yields false.
                IPAddress address = hostAddresses[0];

                for (int i = 0; i < PingAmount; i++)
                {
                    PingReply reply = pingSender.Send(address, TimeOut, buffer);

                    if (reply.Status != IPStatus.Success)
                    {
                        failedPackets++;
                    }
                }

                // Reachable unless every reply failed, for example 4 pings with 3 failures give
                // 75, so true, while 4 failures give 100, so false.
                if (failedPackets / PingAmount * 100 != 100)
                {
                    isReachable = true;
                }
            }
            catch (Exception)
            {
                return false;
            }

            return isReachable;
        }

        /// <summary>
        /// Set the protocol type based on flags
        /// </summary>
        /// <param name="SecurityProtocol">SecurityProtocolType</param>
        /// <returns>SecurityProtocolType</returns>
        public static SecurityProtocolType SetProtocolType(SecurityProtocolType SecurityProtocol)
        {
            SecurityProtocolType securityProtocol = ServicePointManager.SecurityProtocol;

            // Nothing changes unless SSL3, TLS 1.0 or TLS 1.1 is enabled, so a setting of 0 or TLS
            // 1.2 alone passes through untouched.
            if (securityProtocol.HasFlag(SecurityProtocolType.Ssl3) || securityProtocol.HasFlag(SecurityProtocolType.Tls) || securityProtocol.HasFlag(SecurityProtocolType.Tls11))
            {
                securityProtocol &= ~(SecurityProtocolType.Ssl3 | SecurityProtocolType.Tls | SecurityProtocolType.Tls11);

                // If only legacy protocols were set, e.g. Tls|Tls11, clearing them leaves 0, so
                // TLS 1.2 is put in their place.
                if (securityProtocol == 0)
                {
                    securityProtocol |= SecurityProtocolType.Tls12;
                }

                ServicePointManager.SecurityProtocol = securityProtocol;
            }

            return ServicePointManager.SecurityProtocol;
        }

        /// <summary>
        /// formats the file name by removing unsupported characters like #$*&:
        /// </summary>
        /// <param name="fileName">string</param>
        /// <returns>string</returns>
        public static string FormatFileName(string fileName)
        {
            // Characters outside the allowed class become "_", e.g. "a#$b.txt" becomes "a__b.txt";
            // a null fileName throws ArgumentNullException.
            fileName = Regex.Replace(fileName, @"[^0-9a-zA-Z-_.\s]", "_");
            // Runs of underscores, including ones already in the name, collapse to one, so
            // "a__b.txt" ends as "a_b.txt".
            fileName = Regex.Replace(fileName, @"_+", "_");
            
            return fileName;
        }
    }
}
