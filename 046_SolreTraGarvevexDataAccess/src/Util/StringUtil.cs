/*
 * Small string helpers: a shared '.' separator and null-tolerant text conversion.
 */
namespace SolreTra.Garvevex.DataAccess.Util
{
    internal static class StringUtil
    {
        /// <summary>
        /// This is a shared array for splitting on dots, so callers need not create a new one each
        /// time.
        /// </summary>
        public static readonly char[] DotSeparator = new[] { '.' };

        public static string ConvertToString(object obj)
        {
            if (obj != null)
            {
                return obj.ToString();
            }
            // A null object gives an empty string rather than null, so the result can be used in
            // string operations.
            return string.Empty;
        }
    }
}
