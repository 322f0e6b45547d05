namespace SolreTra.Tools.Garvevex.Constants
{
    /// <summary>
    /// Zero is Input, so an unset port reads as an input.
    /// </summary>
    public enum IOPortTypeSet : ushort
    {
        Input = 0,
        Output = 1,

        // Names 005 (and 060) use for members above.
        AI = Input
    }
}
