/*
 * A Garvevex III reference type over the shared FullyQualifiedReference base. It adds parsing that
 * fills the base's site, device and item parts through its Split helper.
 */
using System;

namespace SolreTra.GarvevexIII
{
    /// <summary>
    /// The fully qualified reference of the Garvevex III contracts; see SolreTra.Garvevex.FullyQualifiedReference.
    /// </summary>
    public class FullyQualifiedReference : SolreTra.Garvevex.FullyQualifiedReference
    {
        public FullyQualifiedReference()
        {
        }

        public FullyQualifiedReference(string reference) : base(reference)
        {
        }

        public FullyQualifiedReference(string siteServerHostName, string deviceHostName, string itemPath)
            : base(siteServerHostName, deviceHostName, itemPath)
        {
        }

        /// <summary>Parses the reference; with trim, blanks around its parts are dropped.</summary>
        public static FullyQualifiedReference Parse(string reference, bool trim)
        {
            var fqr = new FullyQualifiedReference();
            // Split writes the three parts straight into the new instance's fields; a false result
            // means the text is not a reference.
            if (!Split(reference, trim, out fqr.site, out fqr.device, out fqr.item))
            {
                throw new FormatException("Not a fully qualified reference: " + reference);
            }
            return fqr;
        }

        public static bool TryParse(string reference, out FullyQualifiedReference result)
        {
            // Unlike Parse, this never trims, and on failure it hands back null instead of the
            // partly filled instance.
            result = new FullyQualifiedReference();
            if (Split(reference, false, out result.site, out result.device, out result.item))
            {
                return true;
            }
            result = null;
            return false;
        }
    }
}
