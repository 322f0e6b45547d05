/*
 * Byte order choices; LittleEndian equals zero, so it is the default.
 */
namespace SolreTra.Tools.Useful.IO
{
    public enum Endianness
    {
        LittleEndian,
        BigEndian
    }
}
