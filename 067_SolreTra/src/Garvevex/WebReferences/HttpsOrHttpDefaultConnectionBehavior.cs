/*
 * Base for behaviors that decide, per host, whether to use https or http, and that remember the
 * answer. Request URIs flow through DoOverrideUri into GetConnectionScheme, which returns a cached
 * ConnectionEntry or asks the subclass's DetectConnectionScheme; the URI's host, port and scheme
 * are then rewritten from that entry. Hosts are keyed in lower case, and every cache access goes
 * through _syncObject. Detected entries expire after 30 minutes without use, while entries pinned
 * through SetSchemeForHost never expire.
 */
using System;
using System.Collections.Generic;
using SolreTra.Garvevex.Logging;

namespace SolreTra.Garvevex.WebReferences
{
    internal abstract class HttpsOrHttpDefaultConnectionBehavior : GarvevexClientConnectionBehavior
    {
        private readonly Dictionary<string, ConnectionEntry> _hostEntryCache = new Dictionary<string, ConnectionEntry>();
        private readonly object _syncObject = new object();
        private ILog log = LogFactory.getInstance();	        
        /// <summary>
        /// This is a sliding idle limit: each lookup that finds a live entry resets its age inside
        /// HasExpired.
        /// </summary>
        private readonly TimeSpan _maxConnectionEntryAge = TimeSpan.FromMinutes(30);	        

		public abstract ConnectionEntry DetectConnectionScheme(string host);

        /// <summary>
        /// Port given to the https entries that SetCertStatusForHost creates on a cache miss.
        /// </summary>
        private readonly int _securedPort = UrlSettings.Instance.SecurePort;
        
        /// <summary>
        /// Holds one host's chosen scheme and port plus the certificate status recorded for it.
        /// After construction, only CertStatus and the last access time change.
        /// </summary>
        public sealed class ConnectionEntry
        {
            private readonly string _host;
            private readonly int _port;
            private readonly string _scheme;
            private readonly bool _perishable;
            private DateTime _lastAccess;
            private GarvevexCertVerificationStatus _certStatus;
            private ILog log = LogFactory.getInstance();
            

            public string Host
            {
                get { return _host; }
            }
            
            public int Port
            {
                get { return _port; }
            }

            public string Scheme
            {
                get { return _scheme; }
            }

            public DateTime LastAccess
            {
                get { return _lastAccess; }
            }

            public GarvevexCertVerificationStatus CertStatus
            {
                get { return _certStatus; }
                set { _certStatus = value; }
            }

            /// <summary>
            /// Takes scheme, host and port straight from the URI, so a URI with no explicit port
            /// gets the scheme's default port. The resulting entry is perishable.
            /// </summary>
            public ConnectionEntry(Uri uri) : this(uri.Scheme, uri.Host, uri.Port) { }

            public ConnectionEntry(string scheme, string host, int port, bool perishable = true)
			{
                _scheme = scheme;
				_host = host;
			    _port = port;
                _perishable = perishable;
                _lastAccess = DateTime.UtcNow;
                _certStatus = GarvevexCertVerificationStatus.Undetermined;
                log.Write(Level.INFO, string.Format("New ConnectionEntry for host {0} using {1}", _host, _scheme));
            }

		    /// <summary>
		    /// Besides testing age, a call that finds the entry live refreshes its access time, so
		    /// an entry used at least every 30 minutes never expires. Non-perishable entries always
		    /// return false and are refreshed too. Example: a perishable entry last used 31 minutes
		    /// ago, checked against 30 minutes, returns true.
		    /// </summary>
		    public bool HasExpired(TimeSpan maxAge)
		    {
                if (_perishable && DateTime.UtcNow - _lastAccess > maxAge)
                {
                    log.Write(Level.INFO, string.Format("ConnectionEntry for host {0} has expired after {1:N0}ms", _host, (DateTime.UtcNow - _lastAccess).TotalMilliseconds));
                    return true;
                }
                _lastAccess = DateTime.UtcNow;
                return false;
			}

			/// <summary>
			/// Keeps the request's path and query but replaces the host, port and scheme with the
			/// cached values.
			/// </summary>
			public Uri OverrideUri(Uri webRequestUri)
			{
				var b = new UriBuilder(webRequestUri);
				b.Host = _host;
			    b.Port = _port;
			    b.Scheme = _scheme;
                log.Write(Level.INFO, string.Format("OverrideUri : host {0} uses {1}", _host, _scheme));
                return b.Uri;
			}
        }

        internal override bool AllowOnlyTrustedServerCertificates
        {
            set
            {
                // Changing the setting drops every cached entry, pinned ones included, so each
                // host is detected again. Setting the same value again leaves the cache intact.
                lock (_syncObject)
                {
                    if (_allowOnlyTrustedServerCertificates != value)
                    {
                        _allowOnlyTrustedServerCertificates = value;
                        _hostEntryCache.Clear();
                    }
                }
            }
        }

        private bool _allowOnlyTrustedServerCertificates;

        protected override Uri DoOverrideUri(Uri webRequestUri)
        {
            var e = GetConnectionScheme(webRequestUri);
            // When detection fails, the request goes out with its original URI.
            return e != null ? e.OverrideUri(webRequestUri) : webRequestUri;
        }

		internal override void InvalidateCacheForHost(string host)
		{
            log.Write(Level.INFO, string.Format("Invalidating cache for host {0}", host));
            lock (_syncObject)
            {
                // Lower-casing matches the key form used by every other cache method.
                host = host.ToLower();
                _hostEntryCache.Remove(host);
            }            
		}

		internal override string GetSchemeForHost(string host)
		{
            lock (_syncObject)
            {
                host = host.ToLower();
                if (_hostEntryCache.ContainsKey(host))
                {
                    return _hostEntryCache[host].Scheme;
                }
            }

		    return string.Empty;
		}

		internal override void SetSchemeForHost(string host, int port, string scheme)
		{
		    host = host.ToLower();
            // Only the exact lower-case strings "https" or "http" pin an entry. Any other value,
            // including "HTTPS", removes the host from the cache instead.
            if (scheme.Equals("https") || scheme.Equals("http"))
            {
                // The entry is non-perishable, so this pinned choice survives HasExpired until it
                // is invalidated or replaced.
                var entry = new ConnectionEntry(scheme, host, port, false);
                lock (_syncObject)
                    _hostEntryCache[host] = entry;                    
            }
            else
            {
                InvalidateCacheForHost(host);
            }            
		}

		internal override GarvevexCertVerificationStatus GetCertStatusForHost(string host)
		{
            lock (_syncObject)
            {
                host = host.ToLower();
                if (_hostEntryCache.ContainsKey(host))
                {
                    return _hostEntryCache[host].CertStatus;
                }
            }
            return GarvevexCertVerificationStatus.Undetermined;
		}

		internal override void SetCertStatusForHost(string host, GarvevexCertVerificationStatus certStatus)
		{
            lock (_syncObject)
            {
                host = host.ToLower();
                // A status can arrive before any detection has run. In that case a perishable
                // https entry on the configured secure port is created so the status has somewhere
                // to live.
                if (!_hostEntryCache.ContainsKey(host))
                {
                    log.Write(Level.INFO, string.Format("SetCertStatusForHost cache miss, hostname {0}", host));
                    var connectionEntry = new ConnectionEntry("https", host, _securedPort);
                    _hostEntryCache.Add(host, connectionEntry);                        
                }
                _hostEntryCache[host].CertStatus = certStatus;
            }		    
		}

        private ConnectionEntry GetConnectionScheme(Uri webRequestUri)
        {
            // Lower-casing first means "Server" and "server" share one cache entry.
            var host = webRequestUri.Host.ToLower();

            ConnectionEntry ce;
            lock (_syncObject)
            {
                if (_hostEntryCache.TryGetValue(host, out ce))
                {
                    // An expired entry is removed so the code below treats it exactly like a miss.
                    if (ce.HasExpired(_maxConnectionEntryAge))
                    {
                        _hostEntryCache.Remove(host);
                        ce = null;
                    }
                }
            }

            if (ce == null)
            {
                // Detection runs outside the lock because it may perform network requests. Two
                // threads that miss the same host can both detect, and the later result overwrites
                // the earlier one.
                ce = DetectConnectionScheme(host);
                lock (_syncObject)
                {
                    // A null result is not cached, so a host that failed detection is probed again
                    // on its next request.
                    if (ce != null)
                    {
                        _hostEntryCache[host] = ce;
                    }
                }
            }
            return ce;
        }

        internal override void DumpHostCache()
        {
            log.Write(Level.INFO, "DumpHostCache columns: Port, Scheme, Accessed, Status, Host");
            lock (_syncObject)
            {
                foreach (var entry in _hostEntryCache)
                {
                    log.Write(Level.INFO, string.Format("{0}  {1}  {2}  {3}  {4}",
                        entry.Value.Port,
                        entry.Value.Scheme,
                        entry.Value.LastAccess,
                        entry.Value.CertStatus,
                        entry.Value.Host));
                }
            }
        }
	}
}
