/*
 * Holds the message texts that Result and HttpResult throw inside ResultException when a result
 * breaks its success or failure rules.
 */
namespace Garvevex.Components.Results
{
    public static class ResultErrors
    {
        public static string SuccessHasError { get; } = "Success result has an error.";

        public static string FailureDoesNotHaveError { get; } = "Failure result does not have an error.";

        public static string FailureIsEmpty { get; } = "Failure result is empty.";

        public static string FailureIsInvalid { get; } = "Failure result is invalid.";

        public static string FailureValueIsInvalid { get; } = "Failure result value is invalid.";

        /// <summary>
        /// HttpResult fills the {0} placeholder with the status code through string.Format, so
        /// NotFound shows by its enum name.
        /// </summary>
        public static string FailureHasInvalidStatusCodeFormat = "Failure result has invalid status code \"{0}\".";

        public static string SuccessHasInvalidStatusCodeFormat = "Success result has invalid status code \"{0}\".";
    }
}
