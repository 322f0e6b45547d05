namespace SolreTra.Tools.Garvevex.DataTypes {

    /// <summary>
    /// Represents fundamntal data types in the Garvevex systems.
    /// </summary>
    /// <remarks>
    /// This enum corresponds to the type IDs defined by "Protocol Revision 7 - 13 Draft 005 ASHRAE 135-2010"
    /// </remarks>
    public enum DataType {
        /// <summary>
        /// Null, data type is absent.
        /// </summary>
        Null = 0,

        /// <summary>
        /// Logical true or false.
        /// </summary>
        Boolean = 1,

        /// <summary>
        /// Unsigned Single-byte integer.
        /// </summary>
        UnsignedByte = 2,

        /// <summary>
        /// Unsigned Double-byte integer.
        /// </summary>
        UnsignedShort = 3,

        /// <summary>
        /// Signed Double-byte integer.
        /// </summary>
        /// <remarks>UnsignedShort is considered inclusive of Short.</remarks>
        Short = 4,

        /// <summary>
        /// Unsigned Four-byte integer.
        /// </summary>
        UnsignedLong = 5,

        /// <summary>
        /// Signed Four-byte integer.
        /// </summary>
        /// <remarks>UnsignedLong is considered inclusive of Long.</remarks>
        Long = 6,

        /// <summary>
        /// Four-byte IEEE-754 floating point number.
        /// </summary>
        Float = 7,

        /// <summary>
        /// Eight-byte IEEE-754 floating point number.
        /// </summary>
        Double = 8,

        /// <summary>
        /// Enumeration value.
        /// </summary>
        EnumMember = 9,

        /// <summary>
        /// Date and Day of Week range.
        /// </summary>
        Date = 10,

        /// <summary>
        /// Time of day range.
        /// </summary>
        Time = 11,

        /// <summary>
        /// BAC bitstring.
        /// </summary>
        BitString = 12,

        /// <summary>
        /// BAC octetstring.
        /// </summary>
        OctetString = 13,

        /// <summary>
        /// ASN String.
        /// </summary>
        String = 14,

        /// <summary>
        /// Object identifier, this defines the type of object referenced by an OId value.
        /// </summary>
        ObjectId = 15,

        /// <summary>
        /// Bacnet object identifier, represents an object, this is specific to the Garvevex Systes, and is the preffered ID. Supports Object Query Strings
        /// </summary>
        BACoid = 16,

        /// <summary>
        /// Object reference.
        /// </summary>
        ObjectReference = 17,

        /// <summary>
        /// Attribute reference.
        /// </summary>
        AttributeReference = 18,

        /// <summary>
        /// Typed list.
        /// </summary>
        Array = 19,

        /// <summary>
        /// Typed bag.
        /// </summary>
        ListOf = 20,

        /// <summary>
        /// Untyped array list.
        /// </summary>
        List = 21,

        /// <summary>
        /// Untyped key value store.
        /// </summary>
        Struct = 22,

        /// <summary>
        /// Generic placeholder for all Numeric Data Types.
        /// </summary>
        Numeric = 23,

        /// <summary>
        /// No value was given; 054 tells it apart from <see cref="Null"/>.
        /// </summary>
        NoValue = 24,

        /// <summary>
        /// The names that the serializers (050) use for BitString, EnumMember, Null and ObjectId.
        /// </summary>
        Bits = BitString,
        Enum = EnumMember,
        None = Null,
        OId = ObjectId,
    }
}
