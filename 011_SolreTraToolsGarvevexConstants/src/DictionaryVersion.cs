namespace SolreTra.Tools.Garvevex.Constants
{
    /// <summary>
    /// Contains dictionary versioning information.
    /// <remarks>Not for inheritance or external cosumption.</remarks>
    /// </summary>
    public static class DictionaryVersion
    {
        /// <summary>
        /// Garvevex dictionary version
        /// </summary>
        public static string Version => "3.0.0.7328";
    }
}
