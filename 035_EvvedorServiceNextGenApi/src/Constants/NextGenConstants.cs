namespace Evvedor.Service.NextGen.Api.Constants
{
    public static class NextGenConstants
    {
        /// <summary>
        /// Private API route prefix with version placeholder.
        /// </summary>
        public const string PrivateApiRoute = "sm/api/v{version:apiVersion}";

        /// <summary>
        /// Maximum characters restriction for feature name
        /// </summary>
        public const int MaxFeatureNameLength = 24;

        /// <summary>
        /// Maximum characters restriction for feature version
        /// </summary>
        public const int MaxFeatureVersionLength = 11;

        /// <summary>
        /// The default flag for features
        /// </summary>
        public const uint DefaultLockSelector = 0x2004;

        /// <summary>
        /// The filename of license DB
        /// </summary>
        public const string LicenseDbFileName = "lservrc";

        /// <summary>
        /// The folder name of SWM license service
        /// </summary>
        public const string LicenseServiceFolderName = "Svc";

        /// <summary>
        /// The folder name of NextGen service
        /// </summary>
        public const string NextGenServiceFolderName = "NextGenService";

        /// <summary>
        /// The MLDA Lite client id
        /// </summary>
        public const string MldaClientId = "mlda-lite";

        /// <summary>
        /// The header namespace
        /// </summary>
        public const string HeaderNamespace = "https://www.vendor.example/swm/softwareactivationmanager";

        /// <summary>
        /// Secret key Prefix for fetching proxy password
        /// </summary>
        public const string SecretAppend = "SECRET_APPEND_PLACEHOLDER";

        /// <summary>
        /// Secret key postfix for fetching proxy password
        /// </summary>
        public const string SecretPrepend = "SECRET_PREPEND_PLACEHOLDER";

        //secret key size
        public const int keySize = 32;

        /// <summary>
        /// MinimumConnectedCount
        /// </summary>
        public const int MinimumConnectedCount = 0;

        /// <summary>
        /// MaximumConnectedCount
        /// </summary>
        public const int MaximumConnectedCount = 2147483647;

        /// <summary>
        /// XML DB file name
        /// </summary>
        public const string XMLDbFileName = "LicenseDB.xml";
    }
}
