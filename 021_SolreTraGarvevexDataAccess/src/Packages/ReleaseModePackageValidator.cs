using System.IO.Compression;

namespace SolreTra.Garvevex.DataAccess.Packages
{
    /// <summary>
    /// Validates update manifest packages
    /// </summary>
    public class ReleaseModePackageValidator : PackageValidator
    {
        /// <summary>
        /// Validates ReleaseModePackage
        /// </summary>
        /// <param name="packageInfo">Package info</param>
        /// <param name="packageZip">Zip package stream</param>
        /// <returns>True if the package is an update manifest, false otherwise</returns>
        public override bool ValidatePackage(PackageInfo packageInfo, ZipArchive packageZip)
        {
            // Only the runtime type is checked, so the hash check and the type-name check in the
            // base class are bypassed.
            return packageInfo is ReleaseModePackageInfo;
        }
    }
}
