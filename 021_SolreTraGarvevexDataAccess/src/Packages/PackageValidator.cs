using System;
using System.IO.Compression;
using System.Security.Cryptography;
using Trace = SolreTra.Garvevex.DataAccess.Trace;

namespace SolreTra.Garvevex.DataAccess.Packages
{
    /// <summary>
    /// Validates a package file
    /// </summary>
    public class PackageValidator
    {
        /// <summary>
        /// Charset used for hash
        /// </summary>
        private const string HASH_CHARSET = "windows-1252";

        /// <summary>
        /// Determines if the given package is valid
        /// </summary>
        /// <param name="packageInfo">Package info</param>
        /// <param name="packageZip">Zip package stream</param>
        /// <returns>True if the package is valid, false otherwise</returns>
        public virtual bool ValidatePackage(PackageInfo packageInfo, ZipArchive packageZip)
        {
            // A Type that doesn't parse as a PackageType is reported and fails validation without
            // looking at the zip.
            if (!IsPackageTypeSupported(packageInfo))
            {
                Trace.WriteLine(System.Diagnostics.TraceLevel.Warning, "Package '" + packageInfo.Name + "' has type '" + packageInfo.Type + "', which is not supported", GetType(), "ValidatePackage");
                return false;
            }
            return VerifyPackageHash(packageZip, packageInfo.Hash);
        }

        /// <summary>
        /// Checks only that the name parses as a PackageType, not that the helper maps it;
        /// Enum.Parse also accepts numeric strings. A null Type throws ArgumentNullException, which
        /// the ArgumentException catch also handles, so it returns false.
        /// </summary>
        public bool IsPackageTypeSupported(PackageInfo packageInfo)
        {
            try
            {
                Enum.Parse(typeof (PackageType), packageInfo.Type);
            }
            catch (ArgumentException )
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// The base implementation accepts every hash; subclasses can override it to compare the
        /// zip contents against packageHash.
        /// </summary>
        public virtual bool VerifyPackageHash(ZipArchive packageZip, string packageHash)
        {
            return true;
        }
    }
}
