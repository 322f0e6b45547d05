/*
 * Numbers the kinds of value an attribute can hold. XmltoClass.GetTypeFromString maps lowercase
 * type names to these, and returns None for an unknown name. The codes are explicit and skip
 * 13–15, 19 and 28.
 */
using System;
using System.Collections.Generic;

namespace SolreTra.GarvevexIII.MoiConversions
{
    internal enum BACNetType
    {
        None = 0,
        Boolean = 1,
        ULong = 2,
        Long = 3,
        Float = 4,
        Double = 5,
        OctetString = 6,
        String = 7,
        BitString = 8,
        Enum = 9,
        Date = 10,
        Time = 11,
        BACoid = 12,
        Byte = 16,
        Short = 17,
        UShort = 18,
        Oid = 20,
        List = 21,
        ListOf = 22,
        Array = 23,
        Struct = 24,
        ObjReference = 25,
        AttrReference = 26,

        Numeric = 27,

        Void = 29
    }
}
