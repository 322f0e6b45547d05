using System;

namespace SolreTra.Tools.Garvevex.DataTypes
{
    /// <summary>
    /// A data type value that converts to the other numeric data types. A conversion that would
    /// lose the value throws <see cref="OverflowException"/>.
    /// </summary>
    public interface IConvertibleDataType : IConvertible
    {
        Boolean ToBoolean();
        Double ToDouble();
        EnumMember ToEnumMember();
        Float ToFloat();
        Long ToLong();
        OId ToOId();
        Short ToShort();
        UnsignedByte ToUnsignedByte();
        UnsignedLong ToUnsignedLong();
        UnsignedShort ToUnsignedShort();
    }
}
