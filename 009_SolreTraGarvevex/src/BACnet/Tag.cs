/*
 * Bit masks and marker values for a tag's first byte: LVTMask covers the low three bits, ClassMask
 * bit 3 and NumberMask the high four bits.
 */
namespace SolreTra.Garvevex.BACnet
{
    internal static class Tag
    {
        internal const byte LVTMask = 0x7;
        internal const byte ClassMask = 0x8;
        internal const byte NumberMask = 0xF0;
        internal const byte ExtendedNumber = 0xF;
        internal const byte InvalidNumber = 0xFF;

        internal const byte ExtendedLVT = 0x5;
        internal const byte ExtendedLength16 = 0xFE;
        internal const byte ExtendedLength32 = 0xFF;

        /// <summary>
        /// Opening and closing markers; both fit within the three bits of LVTMask.
        /// </summary>
        internal const byte Open = 0x6;
        internal const byte Close = 0x7;
    }
}
