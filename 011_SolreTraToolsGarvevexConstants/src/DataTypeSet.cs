using SolreTra.Tools.Garvevex.Constants.Common;

namespace SolreTra.Tools.Garvevex.Constants
{
    /// <summary>
    /// Data type codes held in an unsigned 16-bit field. The numbering has gaps: 13 to 15 and 28
    /// are not assigned, so do not loop over a range and cast each number to this type.
    /// </summary>
    public enum DataTypeSet : ushort
    {
        None = 0,
        Boolean = 1,
        UnsignedLong = 2,
        SignedLong = 3,
        Float = 4,
        DoubleFloat = 5,
        OctetString = 6,
        String = 7,
        BitString = 8,
        Multistate = 9,
        Date = 10,
        Time = 11,
        BacnetObjectId = 12,
        Byte = 16,
        SignedInteger = 17,
        UnsignedInteger = 18,
        /// <summary>
        /// Keep this member so that code 19 is not given to a new type.
        /// </summary>
        Unused = 19,  // deprecated (was subParameterType)
        ObjectId = 20,  // Bacnet Object Id is unsigned 32 bits with 10 bits of type and 22 of instance.  This is a signed 32 bits with 16 bit type and 16 bit instance.
        List = 21,
        ListOf = 22,
        Array = 23,
        Structure = 24,
        ObjectReference = 25,  // Structure containing two fields, iSite or iSiteReference and iElementReference or DeviceReference
        AttributeReference = 26,  // Structure containing three fields, iSite or iSiteReference, iElementReference or DeviceReference and iAttributeReference
        Numeric = 27,  // This type has potential types of DoubleFloat, Float, SignedLong, UnsignedLong and SignedInteger
        /// <summary>
        /// Code 28 is skipped. Void takes 29.
        /// </summary>
        Void = 29,

        // Names 005 (and 060) use for members above.
        Bool = Boolean,
        BooleanData = Boolean,
        Real = Float,
        RealData = Float,
        EnumData = Multistate,
        State = Multistate
    }

}
