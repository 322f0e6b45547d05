namespace Garvevex.Components.Results
{
    /// <summary>
    /// Provides convenience methods and properties for result values such as HTTP status codes.
    /// </summary>
    public static class ResultValues
    {
        /// <summary>
        /// The minimum successful HTTP status code.
        /// </summary>
        public static ushort MinimumSuccessHttpStatusCode { get; } = 200;

        /// <summary>
        /// The maximum successful HTTP status code.
        /// </summary>
        public static ushort MaximumSuccessHttpStatusCode { get; } = 299;
    }
}
