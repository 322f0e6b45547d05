namespace SolreTra.Garvevex.DataAccess.Packages
{

    /// <summary>
    /// States of the Package
    /// </summary>
    public enum PackageInstallState
    {

        /// <summary>
        /// In the process of Validating the Package, either its state is validating,
        /// or need to figure out  
        /// </summary>
        UNKNOWN = 1,

        /// <summary>
        /// Not installed
        /// </summary>
        NOT_INSTALLED = 2,

        /// <summary>
        /// Ignored
        /// </summary>
        IGNORED = 3,

        /// <summary>
        /// Installed
        /// </summary>
        INSTALLED = 4

    }
}
