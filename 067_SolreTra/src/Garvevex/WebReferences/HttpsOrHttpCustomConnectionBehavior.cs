/*
 * Connection behavior that hands each request URI to a caller-supplied delegate and sends the
 * request to whatever URI the delegate returns. The delegate receives this behavior as the sender
 * and the original URI wrapped in OverrideConnectionBehaviorEventArgs. No host state is kept, so
 * scheme lookups return an empty string and certificate status stays Undetermined.
 */
using SolreTra.Garvevex.Logging;
using System;

namespace SolreTra.Garvevex.WebReferences
{
	/// <summary>
	/// Carries the outgoing request URI to the override delegate. The URI is fixed once
	/// constructed.
	/// </summary>
	public class OverrideConnectionBehaviorEventArgs : EventArgs
	{
		public Uri Uri { get; private set; }

		public OverrideConnectionBehaviorEventArgs(Uri uri)
		{
			Uri = uri;
		}
	}

	internal class HttpsOrHttpCustomConnectionBehavior : GarvevexClientConnectionBehavior
	{
        private readonly OverrideConnectionBehaviorDelegate _overrideUri;

        public HttpsOrHttpCustomConnectionBehavior(OverrideConnectionBehaviorDelegate overrideUri)
        {
            _overrideUri = overrideUri;
        }

		protected override Uri DoOverrideUri(Uri webRequestUri)
		{
            // With no delegate supplied, the URI passes through unchanged.
            return _overrideUri != null ? 
                _overrideUri(this, new OverrideConnectionBehaviorEventArgs(webRequestUri)) : webRequestUri;
		}

		internal override string GetSchemeForHost(string host)
		{
			return string.Empty;
		}

		internal override void SetSchemeForHost(string host, int port, string scheme)
		{
		}

		internal override GarvevexCertVerificationStatus GetCertStatusForHost(string host)
		{
			return GarvevexCertVerificationStatus.Undetermined;
		}

		internal override void SetCertStatusForHost(string host, GarvevexCertVerificationStatus certStatus)
		{
		}

		internal override bool AllowOnlyTrustedServerCertificates
		{
			set { }
		}

        internal override void DumpHostCache()
        {
            LogFactory.getInstance().Write(Level.INFO, "Host cache not supported by this device");
        }
	}
}
