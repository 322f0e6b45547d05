namespace SolreTra.Tools.Packaging.Licensing
{
    /// <summary>
    /// Represents the state of a license, both remote and local.
    /// </summary>
    public enum LicenseState
    {
        /// <summary>
        /// The license is present and valid.
        /// </summary>
        Licensed,

        /// <summary>
        /// The license is no longer present.
        /// </summary>
        Unlicensed,

        /// <summary>
        /// The license file has never been available.
        /// </summary>
        NotPresent
    }
}
