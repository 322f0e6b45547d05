/*
 * Wraps a float as a Garvevex data type value that compares and hashes through the wrapped float
 * and converts implicitly to and from it. The explicit IConvertible members forward to the boxed
 * float, so framework conversions such as Convert.ChangeType see a plain float. The
 * IConvertibleDataType members build the other Garvevex numeric types, using checked casts for the
 * integer ones. Accept hands visitors the struct itself.
 */
using System;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.DataTypes
{
    /// <summary>
    /// Represents a four-byte IEEE-754 floating point number.
    /// </summary>
    public struct Float : IPrimitiveDataTypeValue<Float, float>, IConvertibleDataType
    {
        /// <summary>
        /// Gets the zero value for a <see cref="Float"/>.
        /// </summary>
        public static readonly Float Zero = new Float(0.0f);

        /// <summary>
        /// Initializes a new instance of the <see cref="Float"/> struct.
        /// </summary>
        public Float(float value)
        {
            // There is no range check, so NaN and both infinities are kept as given; a default
            // Float holds 0.0f, the same value as Zero.
            Value = value;
        }

        /// <summary>
        /// Gets the primitive value.
        /// </summary>
        public float Value { get; }

        /// <inheritdoc />
        public DataType Type => DataType.Float;

        /// <inheritdoc />
        public override string ToString() => Value.ToRoundtripableString();

        /// <inheritdoc />
        public override int GetHashCode() => Value.GetHashCode();

        /// <inheritdoc />
        public override bool Equals(object obj) => (obj is float primitive && Value.Equals(primitive)) || (obj is Float other && Value.Equals(other.Value));

        /// <inheritdoc />
        public bool Equals(float other) => Value.Equals(other);

        /// <inheritdoc />
        public bool Equals(Float other) => Value.Equals(other.Value);

        /// <inheritdoc />
        public int CompareTo(Float other) => Value.CompareTo(other.Value);

        /// <inheritdoc />
        public int CompareTo(float other) => Value.CompareTo(other);

        public static implicit operator float(Float value) => value.Value;

        /// <summary>
        /// Lets a raw float be passed where a Float is expected; a double argument needs an
        /// explicit cast to float first, because that narrowing is never implicit.
        /// </summary>
        public static implicit operator Float(float value) => new Float(value);

        /// <summary>
        /// Uses float.Equals rather than the primitive ==, so two NaN values compare equal here; !=
        /// below is the exact negation.
        /// </summary>
        public static bool operator ==(Float left, Float right) => left.Value.Equals(right.Value);

        public static bool operator !=(Float left, Float right) => !left.Value.Equals(right.Value);

        /// <inheritdoc />
        public void Accept(IDataTypeVisitor visitor) => visitor.Visit(this);

        #region IConvertible

        /// <summary>
        /// Each member forwards to the boxed float, so GetTypeCode reports TypeCode.Single and the
        /// framework rounds to even: ToInt32 gives 2 for 2.5 and 4 for 3.5, unlike ToLong below,
        /// which truncates.
        /// </summary>
        TypeCode IConvertible.GetTypeCode() => ((IConvertible)Value).GetTypeCode();
        bool IConvertible.ToBoolean(IFormatProvider provider) => ((IConvertible)Value).ToBoolean(provider);
        byte IConvertible.ToByte(IFormatProvider provider) => ((IConvertible)Value).ToByte(provider);
        /// <summary>
        /// A float does not convert to char or DateTime, so this member and ToDateTime throw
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
        /// Uses the primitive == 0, so 0.0f and -0.0f give False, while NaN gives True.
        /// </summary>
        Boolean IConvertibleDataType.ToBoolean() => Value == 0 ? Boolean.False : Boolean.True;
        /// <summary>
        /// The widening is exact but exposes the float's binary value: 0.1f becomes
        /// 0.100000001490116..., not 0.1.
        /// </summary>
        Double IConvertibleDataType.ToDouble() => new Double(Value);
        /// <summary>
        /// The checked casts here and below drop the fraction toward zero and then check the range:
        /// 255.9f gives UnsignedByte 255, -1.0f throws OverflowException here, and NaN or an
        /// infinity throws for every integer target.
        /// </summary>
        EnumMember IConvertibleDataType.ToEnumMember() => new EnumMember(checked((uint)Value));
        Float IConvertibleDataType.ToFloat() => this;
        Long IConvertibleDataType.ToLong() => new Long(checked((int)Value));
        OId IConvertibleDataType.ToOId() => new OId(checked((ushort)Value));
        Short IConvertibleDataType.ToShort() => new Short(checked((short)Value));
        UnsignedByte IConvertibleDataType.ToUnsignedByte() => new UnsignedByte(checked((byte)Value));
        UnsignedLong IConvertibleDataType.ToUnsignedLong() => new UnsignedLong(checked((uint)Value));
        UnsignedShort IConvertibleDataType.ToUnsignedShort() => new UnsignedShort(checked((ushort)Value));

        #endregion
    }
}
