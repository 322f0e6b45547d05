namespace Garvevex.Components.Web.Constants
{
    /// <summary>
    /// Provides convenience methods for web values such as an error message.
    /// </summary>
    public static class WebErrors
    {
        /// <summary>
        /// "Empty encoding."
        /// </summary>
        public static string EmptyEncoding { get; } = "Empty encoding.";

        /// <summary>
        /// "Empty token."
        /// </summary>
        public static string EmptyToken { get; } = "Empty token.";

        /// <summary>
        /// "Invalid failure result."
        /// </summary>
        public static string InvalidFailureResult { get; } = "Invalid failure result.";

        /// <summary>
        /// "Invalid success result."
        /// </summary>
        public static string InvalidSuccessResult { get; } = "Invalid success result.";
    }
}
