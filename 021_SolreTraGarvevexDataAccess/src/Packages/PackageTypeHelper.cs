namespace SolreTra.Garvevex.DataAccess.Packages
{
    /// <summary>
    /// Package helper methods
    /// </summary>
    public static class PackageTypeHelper
    {
        /// <summary>
        /// Retrieves the PackageValidator for the given type
        /// </summary>
        /// <param name="type">Package type</param>
        /// <returns>PackageValidator or null for an unrecognized type</returns>
        public static PackageValidator GetPackageValidator(this PackageType type)
        {
            // Only ReleaseMode is mapped. Any other enum value gets null, which callers
            // dereference without checking.
            if (type == PackageType.ReleaseMode)
            {
                return new ReleaseModePackageValidator();
            }
            return null;
        }

        /// <summary>
        /// Retrieves the PackageParser for the given type
        /// </summary>
        /// <param name="type">Package type</param>
        /// <returns>PackageParser or null for an unrecognized type</returns>
        public static PackageParser GetPackageParser(this PackageType type)
        {
            if (type == PackageType.ReleaseMode)
            {
                return new ReleaseModePackageParser();
            }
            return null;
        }

        /// <summary>
        /// Retrieves the PackageInfo for the given type
        /// </summary>
        /// <param name="type">Package type</param>
        /// <param name="packageLocation">The path for the package file</param>
        /// <returns>PackageInfo or null for an unrecognized type</returns>
        public static PackageInfo CreatePackageInfo(this PackageType type, string packageLocation)
        {
            // Null here makes ParsePackageInfo return null, so the file is reported as having no
            // usable meta data.
            if (type == PackageType.ReleaseMode)
            {
                return new ReleaseModePackageInfo(packageLocation);
            }
            return null;
        }
    }
}
