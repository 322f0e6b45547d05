namespace SolreTra.Garvevex.DataAccess.Packages
{
    /// <summary>
    /// Various Validation states package can have
    /// </summary>
    public enum PackageValidationState
    {
        /// <summary>
        /// Valid Package
        /// </summary>
        VALID,
        /// <summary>
        /// Invalid
        /// </summary>
        INVALID,
        /// <summary>
        /// Needs Validation
        /// </summary>
        REQUIRES_VALIDATION,
        MISSING
    }
}
