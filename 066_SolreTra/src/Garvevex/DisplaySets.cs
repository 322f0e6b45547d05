// Sets of the display data that no file of the repo holds; only the members callers use.
namespace SolreTra.Garvevex
{
    /// <summary>Attribute data types (numbers as in 011's DataTypeSet and ParmDataType; names with no number in the repo have free ones).</summary>
    public enum DataType : ushort
    {
        Null = 0,
        Unsigned = 2,
        Integer = 3,
        Float = 4,
        Double = 5,
        String = 7,
        Enum = 9,
        Date = 10,
        Time = 11,
        UInt8 = 16,
        Int16 = 17,
        UInt16 = 18,
        Int8 = 30,
        Integer64 = 31,
        Unsigned64 = 32,
        UShortIndex = 33,
        Float64 = 34,
        Real = 35,
        Enumerated = 36,
        Unknown = 65535,
    }

    /// <summary>Category of an attribute.</summary>
    public enum AttributeCategory : ushort
    {
        Default = 0,
        CurrentValue = 1,
        Unknown = 65535,
    }

    /// <summary>Engineering units (numbers as in 011's UnitSet).</summary>
    public enum Units : ushort
    {
        Invalid = 65535,
    }

    /// <summary>Display precision (numbers as in 011's DisplayPrecisionSet).</summary>
    public enum DisplayPrecision : ushort
    {
        Unspecified = 65534,
        Invalid = 65535,
    }
}
