namespace SolreTra.Tools.Useful.Exceptions
{
    /// <summary>
    /// Selects how range exception messages are worded.
    /// </summary>
    public enum RangeExceptionStyle : byte
    {
        /// <summary>(Default) Formats the exception message in the form, "Value &gt; 700, but must be &lt; 60."</summary>
        GreaterThanLessThan = 0,

        /// <summary>Only uses the Valid Range constructor parameter to generate the exception message.</summary>
        DescriptorOnly = 1,

        // Other names the callers use for the same styles.
        Value = GreaterThanLessThan,
        Description = DescriptorOnly
    }
}
