namespace Garvevex.Components.Constants
{
    /// <summary>
    /// Provides convenience methods for names such as a header.
    /// </summary>
    /// <remarks>Component in this context refers to Garvevex Security APIs.</remarks>
    public static class ComponentNames
    {
        /// <summary>
        /// "accept-language"
        /// </summary>
        public static string AcceptLanguageRequestHeader { get; } = "accept-language";

        /// <summary>
        /// "Authorization"
        /// </summary>
        public static string AuthorizationRequestHeader { get; } = "Authorization";
    }
}
