namespace Garvevex.Components.Constants
{
    /// <summary>
    /// Provides convenience methods for values such as an error message.
    /// </summary>
    public static class ComponentErrors
    {
        /// <summary>
        /// "Empty token."
        /// </summary>
        public static string EmptyToken { get; } = "Empty token.";

        /// <summary>
        /// "Empty user."
        /// </summary>
        public static string EmptyUser { get; } = "Empty user.";
    }
}
