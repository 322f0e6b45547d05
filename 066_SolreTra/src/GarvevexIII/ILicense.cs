namespace SolreTra.GarvevexIII
{
    /// <summary>
    /// License state.
    /// </summary>
    public interface ILicense
    {
        /// <summary>
        /// Gets or sets a value indicating whether the feature is licensed.
        /// </summary>
        bool IsLicensed { get; set; }

        /// <summary>
        /// Gets or sets the license status.
        /// </summary>
        int LicenseStatus { get; set; }
    }
}
