/*
 * Builds a WebProxy from the saved host and port. It adds credentials from the user profile only
 * when a user name and a protected password are both present.
 */
namespace Evvedor.Ui.Model
{
    using System.Net;
    using System.Text;
    using Evvedor.Common.Configuration;

    /// <summary>
    /// The proxy the user set, with the proxy credentials of the user profile.
    /// </summary>
    public class ProxySettings
    {
        public bool IsProxyRequired { get; set; }

        public string ProxyHostUrl { get; set; }

        public int ProxyPortNo { get; set; }

        public WebProxy WebProxy
        {
            get
            {
                // A blank host gives a WebProxy with no address, and IsProxyRequired is not read
                // here. The port is used only with a host, so host proxy.local with port 8080
                // gives new WebProxy("proxy.local", 8080).
                var proxy = string.IsNullOrWhiteSpace(this.ProxyHostUrl) ? new WebProxy() : new WebProxy(this.ProxyHostUrl, this.ProxyPortNo);
                var credential = UserProfile.ProxyCredential;
                if (credential != null && !string.IsNullOrEmpty(credential.UserName) && credential.Password != null)
                {
                    // The stored password is unprotected and decoded as UTF-8 on each read. Every
                    // read of WebProxy builds a new proxy.
                    proxy.Credentials = new NetworkCredential(credential.UserName, Encoding.UTF8.GetString(EvvedorSecurity.Unprotect(credential.Password)));
                }
                return proxy;
            }
        }
    }
}
