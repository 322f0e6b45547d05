/*
 * Computes a size for a string as two per character plus one.
 */
namespace SolreTra.Garvevex.BACnet
{
    public static class TaggedValue
    {
        /// <summary>
        /// A null string gives 1, and "abc" gives 2 * 3 + 1 = 7.
        /// </summary>
        public static int CalculateSize(string valueToBeEncoded)
        {
            return valueToBeEncoded == null
                       ? 1
                       : (2 * valueToBeEncoded.Length) + 1;
        }
    }
}
