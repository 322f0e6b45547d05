/*
 * Wraps a bool as a data type value. It converts implicitly to and from bool and compares equal to
 * either form. Each IConvertible member forwards to the wrapped bool, so it behaves exactly as a
 * bool does. The IConvertibleDataType members map true to 1 and false to 0 in each target type,
 * which lets a Boolean be read as any numeric data type.
 */
using System;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.DataTypes
{
    /// <summary>
    /// Represents a logical true or false.
    /// </summary>
    public struct Boolean : IPrimitiveDataTypeValue<Boolean, bool>, IConvertibleDataType
    {
        /// <summary>
        /// The true value.
        /// </summary>
        public static readonly Boolean True = new Boolean(true);

        /// <summary>
        /// The false value (also the default).
        /// </summary>
        public static readonly Boolean False = new Boolean(false);

        /// <summary>
        /// Initializes a new instance of the <see cref="Boolean"/> struct.
        /// </summary>
        public Boolean(bool value)
        {
            // The value is fixed at construction; a default instance holds false.
            Value = value;
        }

        /// <summary>
        /// Gets the primitive value.
        /// </summary>
        public bool Value { get; }

        /// <inheritdoc />
        public DataType Type => DataType.Boolean;

        /// <inheritdoc />
        public override string ToString() => Value.AsString();

        /// <inheritdoc />
        public override int GetHashCode() => Value.GetHashCode();

        /// <inheritdoc />
        public override bool Equals(object obj) => (obj is bool primitive && Value.Equals(primitive)) || (obj is Boolean other && Value.Equals(other.Value));

        /// <inheritdoc />
        public bool Equals(bool other) => Value.Equals(other);

        /// <inheritdoc />
        public bool Equals(Boolean other) => Value.Equals(other.Value);

        /// <inheritdoc />
        public int CompareTo(Boolean other) => Value.CompareTo(other.Value);

        /// <inheritdoc />
        public int CompareTo(bool other) => Value.CompareTo(other);

        /// <summary>
        /// Lets a Boolean be used directly in conditions and wherever a bool is expected.
        /// </summary>
        public static implicit operator bool(Boolean value) => value.Value;

        /// <summary>
        /// Lets a bool literal be assigned or passed where a Boolean is expected.
        /// </summary>
        public static implicit operator Boolean(bool value) => new Boolean(value);

        /// <summary>
        /// Compares only the wrapped values, so new Boolean(true) == Boolean.True.
        /// </summary>
        public static bool operator ==(Boolean left, Boolean right) => left.Value.Equals(right.Value);

        public static bool operator !=(Boolean left, Boolean right) => !left.Value.Equals(right.Value);

        /// <inheritdoc />
        public void Accept(IDataTypeVisitor visitor) => visitor.Visit(this);

        #region IConvertible

        /// <summary>
        /// These are explicit interface members, reachable only through an IConvertible reference.
        /// They give bool's results, for example ToInt32 yields 1 for true.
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
        /// Already the target type, so it returns itself.
        /// </summary>
        Boolean IConvertibleDataType.ToBoolean() => this;
        /// <summary>
        /// true becomes 1.0 and false becomes 0.0.
        /// </summary>
        Double IConvertibleDataType.ToDouble() => new Double(Value ? 1 : 0);
        /// <summary>
        /// true becomes member 1 and false member 0.
        /// </summary>
        EnumMember IConvertibleDataType.ToEnumMember() => new EnumMember(Value ? 1u : 0u);
        Float IConvertibleDataType.ToFloat() => new Float(Value ? 1 : 0);
        Long IConvertibleDataType.ToLong() => new Long(Value ? 1 : 0);
        /// <summary>
        /// The same 1 or 0, cast to ushort for the object id.
        /// </summary>
        OId IConvertibleDataType.ToOId() => new OId((ushort)(Value ? 1 : 0));
        Short IConvertibleDataType.ToShort() => new Short((short)(Value ? 1 : 0));
        /// <summary>
        /// The 1 or 0 is cast to each narrower type, which always fits.
        /// </summary>
        UnsignedByte IConvertibleDataType.ToUnsignedByte() => new UnsignedByte((byte)(Value ? 1 : 0));
        UnsignedLong IConvertibleDataType.ToUnsignedLong() => new UnsignedLong(Value ? 1u : 0u);
        UnsignedShort IConvertibleDataType.ToUnsignedShort() => new UnsignedShort((ushort)(Value ? 1 : 0));

        #endregion
    }
}
