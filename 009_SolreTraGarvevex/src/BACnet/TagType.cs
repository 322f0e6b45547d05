/*
 * Numbers the tag types 0 through 12 in order, plus JalberioList at 21, each stored in a byte.
 */
namespace SolreTra.Garvevex.BACnet
{
    public enum TagType : byte
    {
        Null = 0,
        Boolean = 1,
        Unsigned = 2,
        Signed = 3,
        Real = 4,
        Double = 5,
        OctetString = 6,
        CharacterString = 7,
        BitString = 8,
        Enumerated = 9,
        Date = 10,
        Time = 11,
        ObjectIdentifier = 12,
        JalberioList = 21
    }
}
