using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.CovServer
{
    /// <summary>
    /// Provides methods for parsing optional BACnet IE attributes which
    /// have context tags.  For simple attributes (i.e. simple data types)
    /// like enumeration, and signed/unsigned integers.  We don't
    /// go this route for more complex attributes like those involving alarms.
    /// </summary>
    public class OptionalAttributeReader : BACnetReader
    {
        /// <summary>
        /// The optional readers hide base members of the same name with new, so they run only when
        /// called through an OptionalAttributeReader reference.
        /// </summary>
        public OptionalAttributeReader(byte[] bytes) : base(bytes)
        {}

        /// <summary>
        /// Reads an enumeration if the next element contains the
        /// expected tag number.
        /// </summary>
        /// <param name="expectedTagNumber">The tag number to check.</param>
        /// <returns>The enumeration value if the context tag matches as a nullable, null otherwise.</returns>
        public new ushort? ReadOptionalEnum16CS(byte expectedTagNumber)
        {
            // On a mismatch only the peek runs, so null is returned and the element is left for
            // the next read.
            if (PeekAtTagNumberCS() == expectedTagNumber)
            {
                return ReadEnum16CS(expectedTagNumber);
            }
            return null;
        }

        /// <summary>
        /// Reads an unsigned value if the next element contains the
        /// expected tag number.
        /// </summary>
        /// <param name="expectedTagNumber">The tag number to check.</param>
        /// <returns>The unsigned value if the context tags matches as a nullable,
        /// null otherwise</returns>
        public new uint? ReadOptionalUnsignedCS(byte expectedTagNumber)
        {
            if (PeekAtTagNumberCS() == expectedTagNumber)
            {
                return ReadUnsignedCS(expectedTagNumber);
            }
            return null;
        }
    }
}
