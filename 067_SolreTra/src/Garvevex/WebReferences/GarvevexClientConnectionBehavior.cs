/*
 * Abstract contract for how a web service client rewrites request URIs and keeps a per-host scheme
 * and certificate status. Callers use OverrideUri, which forwards to the subclass's DoOverrideUri.
 */
using System;

namespace SolreTra.Garvevex.WebReferences
{
	internal abstract class GarvevexClientConnectionBehavior
	{
		protected abstract Uri DoOverrideUri(Uri webRequestUri);

		internal abstract string GetSchemeForHost(string host);

		internal abstract void SetSchemeForHost(string host, int port, string scheme);

        internal abstract GarvevexCertVerificationStatus GetCertStatusForHost(string host);

        internal abstract void SetCertStatusForHost(string host, GarvevexCertVerificationStatus certStatus);

        internal abstract bool AllowOnlyTrustedServerCertificates { set; }

        internal abstract void DumpHostCache();

        internal Uri OverrideUri(Uri webRequestUri)
		{
			return DoOverrideUri(webRequestUri);
		}

		/// <summary>
		/// The default does nothing. Subclasses that keep a host cache override it to drop that
		/// host's entry.
		/// </summary>
		internal virtual void InvalidateCacheForHost(string host)
		{
		}
	}
}
