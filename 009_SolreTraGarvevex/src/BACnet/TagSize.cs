/*
 * Size constants per kind of tagged value, given as bytes; many kinds share 5, Double is 10, and
 * Null, Open and Close are 1.
 */
namespace SolreTra.Garvevex.BACnet
{
    public class TagSize
    {
        public const byte Null = 0x01;
        public const byte Boolean = 0x02;
        public const byte Unsigned = 0x05;
        /// <summary>
        /// Signed shares the value 5 with Unsigned and several other kinds, so a size alone cannot
        /// tell these kinds apart.
        /// </summary>
        public const byte Signed = 0x05;
        public const byte Real = 0x05;
        public const byte Double = 0x0A;
        public const byte OctetString = 0x04;
        public const byte CharacterString = 0x05;
        public const byte BitString = 0x05;
        public const byte Enumerated = 0x05;
        public const byte Date = 0x05;
        public const byte Time = 0x05;
        public const byte ObjectIdentifier = 0x05;
        
        /// <summary>
        /// Byte, Short and UShort have no matching member in TagType.
        /// </summary>
        public const byte Byte = 0x02;
        public const byte Short = 0x03;
        public const byte UShort = 0x03;

        public const byte Open = 0x01;
        public const byte Close = 0x01;
    }
}
