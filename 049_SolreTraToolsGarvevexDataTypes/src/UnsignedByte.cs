/*
 * Wraps a byte as a data-type value that converts implicitly to and from byte and compares, hashes
 * and formats through its byte. Equals(object) accepts either a boxed byte or another
 * UnsignedByte, so a boxed 5 and an UnsignedByte of 5 count as equal. The IConvertible members
 * forward to the byte's own IConvertible. The IConvertibleDataType members build each sibling data
 * type from the same value.
 */
using System;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.DataTypes
{
    /// <summary>
    /// Represents an 8-bit unsigned integer.
    /// </summary>
    public struct UnsignedByte : IPrimitiveDataTypeValue<UnsignedByte, byte>, IConvertibleDataType
    {
        /// <summary>
        /// Gets the zero value for an <see cref="UnsignedByte"/>.
        /// </summary>
        public static readonly UnsignedByte Zero = new UnsignedByte(0);

        /// <summary>
        /// Initializes a new instance of the <see cref="UnsignedByte"/> struct.
        /// </summary>
        public UnsignedByte(byte value)
        {
            // Value is the only state and is fixed here; default(UnsignedByte) also has Value 0,
            // the same as Zero.
            Value = value;
        }

        /// <summary>
        /// Gets the primitive value.
        /// </summary>
        public byte Value { get; }

        /// <inheritdoc />
        public DataType Type => DataType.UnsignedByte;

        /// <inheritdoc />
        public override string ToString() => Value.AsString();

        /// <inheritdoc />
        public override int GetHashCode() => Value.GetHashCode();

        /// <inheritdoc />
        public override bool Equals(object obj) => (obj is byte primitive && Value.Equals(primitive)) || (obj is UnsignedByte other && Value.Equals(other.Value));

        /// <inheritdoc />
        public bool Equals(byte other) => Value.Equals(other);

        /// <inheritdoc />
        public bool Equals(UnsignedByte other) => Value.Equals(other.Value);

        /// <inheritdoc />
        public int CompareTo(UnsignedByte other) => Value.CompareTo(other.Value);

        /// <inheritdoc />
        public int CompareTo(byte other) => Value.CompareTo(other);

        /// <summary>
        /// Widening to byte never loses data, so an UnsignedByte can go anywhere a byte is
        /// expected.
        /// </summary>
        public static implicit operator byte(UnsignedByte value) => value.Value;

        /// <summary>
        /// Every byte from 0 to 255 is a valid UnsignedByte, so this conversion needs no range
        /// check.
        /// </summary>
        public static implicit operator UnsignedByte(byte value) => new UnsignedByte(value);

        /// <summary>
        /// Compares by Value, which agrees with Equals(UnsignedByte) and GetHashCode.
        /// </summary>
        public static bool operator ==(UnsignedByte left, UnsignedByte right) => left.Value.Equals(right.Value);

        /// <summary>
        /// Exact negation of ==, so the two operators never both hold.
        /// </summary>
        public static bool operator !=(UnsignedByte left, UnsignedByte right) => !left.Value.Equals(right.Value);

        /// <inheritdoc />
        public void Accept(IDataTypeVisitor visitor) => visitor.Visit(this);

        #region IConvertible

        /// <summary>
        /// Each member forwards to byte's IConvertible, so GetTypeCode reports TypeCode.Byte.
        /// Narrowing conversions throw OverflowException, for example 200 through ToSByte, which
        /// only holds up to 127.
        /// </summary>
        TypeCode IConvertible.GetTypeCode() => ((IConvertible)Value).GetTypeCode();
        bool IConvertible.ToBoolean(IFormatProvider provider) => ((IConvertible)Value).ToBoolean(provider);
        byte IConvertible.ToByte(IFormatProvider provider) => ((IConvertible)Value).ToByte(provider);
        char IConvertible.ToChar(IFormatProvider provider) => ((IConvertible)Value).ToChar(provider);
        DateTime IConvertible.ToDateTime(IFormatProvider provider) => ((IConvertible)Value).ToDateTime(provider);
        decimal IConvertible.ToDecimal(IFormatProvider provider) => ((IConvertible)Value).ToDecimal(provider);
        double IConvertible.ToDouble(IFormatProvider provider) => ((IConvertible)Value).ToDouble(provider);
        short IConvertible.ToInt16(IFormatProvider provider) => ((IConvertible)Value).ToInt16(provider);
        int IConvertible.ToInt32(IFormatProvider provider) => ((IConvertible)Value).ToInt32(provider);
        long IConvertible.ToInt64(IFormatProvider provider) => ((IConvertible)Value).ToInt64(provider);
        sbyte IConvertible.ToSByte(IFormatProvider provider) => ((IConvertible)Value).ToSByte(provider);
        float IConvertible.ToSingle(IFormatProvider provider) => ((IConvertible)Value).ToSingle(provider);
        ushort IConvertible.ToUInt16(IFormatProvider provider) => ((IConvertible)Value).ToUInt16(provider);
        uint IConvertible.ToUInt32(IFormatProvider provider) => ((IConvertible)Value).ToUInt32(provider);
        ulong IConvertible.ToUInt64(IFormatProvider provider) => ((IConvertible)Value).ToUInt64(provider);
        string IConvertible.ToString(IFormatProvider provider) => ((IConvertible)Value).ToString(provider);
        object IConvertible.ToType(Type conversionType, IFormatProvider provider) => ((IConvertible)Value).ToType(conversionType, provider);

        #endregion

        #region IConvertibleDataType

        /// <summary>
        /// Zero maps to False and any non-zero value maps to True, so 7 and 255 both give True.
        /// </summary>
        Boolean IConvertibleDataType.ToBoolean() => Value == 0 ? Boolean.False : Boolean.True;
        Double IConvertibleDataType.ToDouble() => new Double(Value);
        EnumMember IConvertibleDataType.ToEnumMember() => new EnumMember(Value);
        Float IConvertibleDataType.ToFloat() => new Float(Value);
        Long IConvertibleDataType.ToLong() => new Long(Value);
        OId IConvertibleDataType.ToOId() => new OId(Value);
        Short IConvertibleDataType.ToShort() => new Short(Value);
        /// <summary>
        /// Already the target type, so it returns a copy of this struct rather than building a new
        /// value.
        /// </summary>
        UnsignedByte IConvertibleDataType.ToUnsignedByte() => this;
        UnsignedLong IConvertibleDataType.ToUnsignedLong() => new UnsignedLong(Value);
        UnsignedShort IConvertibleDataType.ToUnsignedShort() => new UnsignedShort(Value);

        #endregion
    }
}
