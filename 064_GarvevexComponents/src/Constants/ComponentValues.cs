namespace Garvevex.Components.Constants
{
    /// <summary>
    /// Provides convenience methods for values such as locales.
    /// </summary>
    /// <remarks>Component in this context refers to Garvevex Security APIs.</remarks>
    public static class ComponentValues
    {
        /// <summary>
        /// "Bearer"
        /// </summary>
        public static string BearerTokenPrefix { get; } = "Bearer";

        /// <summary>
        /// "en-US"
        /// </summary>
        public static string DefaultLocale { get; } = "en-US";
    }
}
