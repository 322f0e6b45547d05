/*
 * Exposes a collection of certificates through one read-only property.
 */
using System.Collections.Generic;

namespace SolreTra.Tools.Packaging.Bundles
{
    public interface ICertificateSource
    {
        IEnumerable<ICertificate> Certificates { get; }
    }
}
