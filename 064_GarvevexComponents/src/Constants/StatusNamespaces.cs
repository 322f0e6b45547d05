namespace Garvevex.Components.Constants
{
    /// <summary>
    /// Provides convenience methods for status namespaces.
    /// </summary>
    /// <remarks>
    /// Constants should mirror the Garvevex API unless they are styled otherwise for a specific purpose, such as user
    /// interfaces.
    /// </remarks>
    public class StatusNamespaces
    {
        /// <summary>
        /// "enum.core"
        /// </summary>
        public static string CoreEnumApiNamespace { get; } = "enum.core";
    }
}
