/*
 * Lists handler kinds as sequential numbers, with the top bit reserved as a Nullable flag that can
 * be ORed onto any kind.
 */
using System;

namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
    [Flags]
    public enum PropertyHandlerTypes : ulong
    {
        /// <summary>
        /// The kinds are plain sequential numbers, not separate bits, so only Nullable combines
        /// cleanly. For example, Nullable | Short is 0x800000000000000A, and masking Nullable off
        /// gives Short (10) back. Array | Boolean, however, is 3, which is just Boolean.
        /// </summary>
        Nullable    =                0x8000000000000000,

        Unknown     =               0,
        Custom       =      1,

        Array         =         2,
        Boolean        =          3,
        Date            =         4,
        Enum             =        5,
        Float             =       6,
        HexBinary          =      7,
        ListOf              =     8,
        Numeric              =    9,
        Short                   =  10,
        String                  =  11,
        Struct                  =  12,
        Time                  =    13,
        UnsignedByte            =  14,
        UnsignedLong             = 15,
        UnsignedShort            = 16,
        Long                     = 17,
        Double                   = 18,
        AttributeReference       = 19,
        BACoid                   = 20,
        Bits                     = 21,
        ObjectReference          = 22,
        OId                      = 23,
        List                     = 24,
        Choice                   = 25,
    }
}
