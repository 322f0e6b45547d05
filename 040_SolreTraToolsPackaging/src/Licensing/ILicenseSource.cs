/*
 * Contract for a source that checks one license requirement or lists every license it holds.
 */
using System.Collections.Generic;

namespace SolreTra.Tools.Packaging.Licensing
{
    public interface ILicenseSource
    {
        LicenseQueryStatus CheckLicense(LicenseRequirement license);
        IEnumerable<LicenseQueryResult> GetAllLicenses();
    }
}
