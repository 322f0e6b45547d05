namespace SolreTra.Garvevex.DataAccess.Packages
{
    /// <summary>
    /// Various Package Types 
    /// </summary>
    public enum PackageType
    {
        /// <summary>
        /// Release Mode, Normal Mode
        /// </summary>
        ReleaseMode,
    }
}
