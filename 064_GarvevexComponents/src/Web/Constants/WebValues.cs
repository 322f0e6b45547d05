namespace Garvevex.Components.Web.Constants
{
    /// <summary>
    /// Provides convenience methods for web values such as media types.
    /// </summary>
    public static class WebValues
    {
        /// <summary>
        /// "Bearer"
        /// </summary>
        public static string BearerTokenScheme { get; } = "Bearer";

        /// <summary>
        /// "application/json"
        /// </summary>
        public static string AppJsonMediaType { get; } = "application/json";
    }
}
