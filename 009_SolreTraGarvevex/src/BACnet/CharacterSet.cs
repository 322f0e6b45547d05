/*
 * Enumerates character set codes as byte values, numbered zero through five.
 */
namespace SolreTra.Garvevex.BACnet
{
    internal enum CharacterSet : byte
    {
        ANSI_X3_4 = 0,
        IBM_Microsoft_DBCS = 1,
        JIS_C_6226 = 2,
        ISO_10646_UCS_4 = 3,
        ISO_10646_UCS_2 = 4,
        ISO_8859_1 = 5
    }
}
