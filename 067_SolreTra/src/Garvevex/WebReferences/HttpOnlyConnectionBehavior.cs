/*
 * Connection behavior that leaves every request URI untouched and reports "http" for every host.
 * It keeps no host cache, so the scheme and certificate setters discard their input, certificate
 * status is always Undetermined, and DumpHostCache only logs a fixed line.
 */
using System;
using SolreTra.Garvevex.Logging;

namespace SolreTra.Garvevex.WebReferences
{
	internal class HttpOnlyConnectionBehavior : GarvevexClientConnectionBehavior
	{
        protected override Uri DoOverrideUri(Uri webRequestUri)
        {
            return webRequestUri;
        }

        internal override string GetSchemeForHost(string host)
        {
            return "http";
        }

        internal override void SetSchemeForHost(string host, int port, string scheme)
        {
        }

        internal override GarvevexCertVerificationStatus GetCertStatusForHost(string host)
        {
            return GarvevexCertVerificationStatus.Undetermined;
        }

        internal override void SetCertStatusForHost(string host,
            GarvevexCertVerificationStatus certStatus)
        {
        }

        internal override bool AllowOnlyTrustedServerCertificates
        {
            set { }
        }

        internal override void DumpHostCache()
        {
            LogFactory.getInstance().Write(Level.INFO, "DumpHostCache - http only behavior");
        }
    }
}
