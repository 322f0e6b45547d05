namespace SolreTra.Garvevex.DataAccess.Synchronization.Common
{
    internal static class AgentAssert
    {
        /// <summary>
        /// Always zero, so callers pass no real line number.
        /// </summary>
        internal const int LineNumber = 0;

        private static void GenerateStackTrace(int lineNumber, out string currentTrace)
        {
            // Always produces an empty trace; the lineNumber argument is not used.
            currentTrace = string.Empty;
        }

        /// <summary>
        /// Method to check if an assertion is valid
        /// </summary>
        /// <param name="condition">Condition to be tested</param>
        /// <param name="errorText">Message to be displayed, if assertion does not succeed</param>
        /// <param name="lineNumber">Line from where assertion was called</param>
        internal static void CheckCondition(bool condition, string errorText, [System.Runtime.CompilerServices.CallerLineNumber] int lineNumber = 0)
        {
            if (condition == false)
            {
                string stackTrace;
                GenerateStackTrace(lineNumber, out stackTrace);

                // Only errorText is thrown; the status stays at the default Fail.
                throw new AgentException(errorText);
            }
        }
    }
}
