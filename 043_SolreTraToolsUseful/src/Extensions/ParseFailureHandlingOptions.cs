namespace SolreTra.Tools.Useful.Extensions
{
    /// <summary>
    /// Chooses between a default value and an exception when parsing fails.
    /// </summary>
    public enum ParseFailureHandlingOptions
    {
        ReturnDefault,
        ThrowException
    }
}
