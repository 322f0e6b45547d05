namespace SolreTra.Tools.Useful.Extensions
{
    /// <summary>
    /// Chooses between a default value and an exception when parsing fails.
    /// </summary>
    public enum ParseFailureHandlingOptions
    {
        ReturnDefault,
        ThrowException,

        // Other names the callers use for the same two choices.
        ReturnDefaultType = ReturnDefault,
        ReturnZero = ReturnDefault,
        Null = ReturnDefault,
        LogFailureAndContinue = ReturnDefault,
        ThrowNewException = ThrowException,
        ThrowError = ThrowException,
        Exception = ThrowException,
        // 005 Caf wraps these calls in Helpers.ThrowOnFailure, which needs the failure thrown.
        ReturnInvalid = ThrowException
    }
}
