/*
 * Wraps a double as a Garvevex data type value that compares and hashes through the wrapped double
 * and converts implicitly to and from it. There are two conversion paths. The explicit
 * IConvertible members forward to the boxed double, so framework conversions such as
 * Convert.ChangeType see a plain double. The IConvertibleDataType members build the other Garvevex
 * numeric types with checked casts. Accept hands visitors the struct itself.
 */
using System;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.DataTypes
{
    /// <summary>
    /// Represents an eight-byte IEEE-754 floating point number.
    /// </summary>
    public struct Double : IPrimitiveDataTypeValue<Double, double>, IConvertibleDataType
    {
        /// <summary>
        /// Gets the zero value for a <see cref="Double"/>.
        /// </summary>
        public static readonly Double Zero = new Double(0.0d);

        /// <summary>
        /// Initializes a new instance of the <see cref="Double"/> struct.
        /// </summary>
        public Double(double value)
        {
            // There is no range check, so NaN and both infinities are kept as given; a default
            // Double holds 0.0, the same value as Zero.
            Value = value;
        }

        /// <summary>
        /// Gets the primitive value.
        /// </summary>
        public double Value { get; }

        /// <inheritdoc />
        public DataType Type => DataType.Double;

        /// <inheritdoc />
        public override string ToString() => Value.ToRoundtripableString();

        /// <inheritdoc />
        public override int GetHashCode() => Value.GetHashCode();

        /// <inheritdoc />
        public override bool Equals(object obj) => (obj is double primitive && Value.Equals(primitive)) || (obj is Double other && Value.Equals(other.Value));

        /// <inheritdoc />
        public bool Equals(double other) => Value.Equals(other);

        /// <inheritdoc />
        public bool Equals(Double other) => Value.Equals(other.Value);

        /// <inheritdoc />
        public int CompareTo(Double other) => Value.CompareTo(other.Value);

        /// <inheritdoc />
        public int CompareTo(double other) => Value.CompareTo(other);

        public static implicit operator double(Double value) => value.Value;

        /// <summary>
        /// Lets a raw double be passed wherever a Double is expected, so Double d = 2.5 wraps 2.5;
        /// neither this conversion nor the one above changes the value.
        /// </summary>
        public static implicit operator Double(double value) => new Double(value);

        /// <summary>
        /// Uses double.Equals rather than the primitive ==, so two NaN values compare equal here;
        /// != below is the exact negation.
        /// </summary>
        public static bool operator ==(Double left, Double right) => left.Value.Equals(right.Value);

        public static bool operator !=(Double left, Double right) => !left.Value.Equals(right.Value);

        /// <inheritdoc />
        public void Accept(IDataTypeVisitor visitor) => visitor.Visit(this);

        #region IConvertible

        /// <summary>
        /// Each member forwards to the boxed double, so GetTypeCode reports TypeCode.Double and the
        /// framework rounds to even: ToInt32 gives 2 for 2.5 and 4 for 3.5, unlike ToLong below,
        /// which truncates.
        /// </summary>
        TypeCode IConvertible.GetTypeCode() => ((IConvertible)Value).GetTypeCode();
        bool IConvertible.ToBoolean(IFormatProvider provider) => ((IConvertible)Value).ToBoolean(provider);
        byte IConvertible.ToByte(IFormatProvider provider) => ((IConvertible)Value).ToByte(provider);
        /// <summary>
        /// A double does not convert to char or DateTime, so this member and ToDateTime throw
        /// InvalidCastException.
        /// </summary>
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
        /// Uses the primitive == 0, so 0.0 and -0.0 give False, while NaN, which is not equal to
        /// zero, gives True.
        /// </summary>
        Boolean IConvertibleDataType.ToBoolean() => Value == 0 ? Boolean.False : Boolean.True;
        Double IConvertibleDataType.ToDouble() => this;
        /// <summary>
        /// The checked casts here and below first drop the fraction toward zero and then check the
        /// range: 255.9 gives UnsignedByte 255, 256.0 throws OverflowException, and NaN or an
        /// infinity throws for every integer target.
        /// </summary>
        EnumMember IConvertibleDataType.ToEnumMember() => new EnumMember(checked((uint)Value));
        /// <summary>
        /// This cast is not checked: narrowing rounds to the nearest float, and a magnitude beyond
        /// float's range becomes an infinity instead of throwing.
        /// </summary>
        Float IConvertibleDataType.ToFloat() => new Float((float)Value);
        Long IConvertibleDataType.ToLong() => new Long(checked((int)Value));
        /// <summary>
        /// The truncated value must fit 0 to 65535, so -1.0 throws here.
        /// </summary>
        OId IConvertibleDataType.ToOId() => new OId(checked((ushort)Value));
        Short IConvertibleDataType.ToShort() => new Short(checked((short)Value));
        UnsignedByte IConvertibleDataType.ToUnsignedByte() => new UnsignedByte(checked((byte)Value));
        UnsignedLong IConvertibleDataType.ToUnsignedLong() => new UnsignedLong(checked((uint)Value));
        UnsignedShort IConvertibleDataType.ToUnsignedShort() => new UnsignedShort(checked((ushort)Value));

        #endregion
    }
}
