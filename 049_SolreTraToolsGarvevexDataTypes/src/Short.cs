/*
 * Wraps a 16-bit signed integer as a typed data value. Equality, ordering and hashing all defer to
 * the wrapped short, and mixed operators compare directly with raw shorts. A large set of cast
 * operators moves values to and from the raw numeric types and the library's other value types.
 * The implicit casts are limited to byte, UnsignedByte and short, where no value can change. The
 * explicit casts narrow by plain C# casts, so out-of-range numbers are reshaped rather than
 * rejected. The standard IConvertible members forward to the boxed short. The IConvertibleDataType
 * members instead check their ranges and throw OverflowException for negatives or too-large
 * values.
 */
using System;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.DataTypes
{
    /// <summary>
    /// Represents a 16-bit signed integer.
    /// </summary>
    public struct Short : IPrimitiveDataTypeValue<Short, short>, IConvertibleDataType
    {
        /// <summary>
        /// Gets the minimum valid value for a <see cref="Short"/>.
        /// </summary>
        public static readonly Short MinValue = new Short(Int16.MinValue);

        /// <summary>
        /// Gets the maximum valid value for a <see cref="Short"/>.
        /// </summary>
        public static readonly Short MaxValue = new Short(Int16.MaxValue);

        /// <summary>
        /// Gets the zero value for a <see cref="Short"/>.
        /// </summary>
        public static readonly Short Zero = new Short(0);

        /// <summary>
        /// Initializes a new instance of the <see cref="Short"/> struct.
        /// </summary>
        public Short(short value)
        {
            // Any short is valid, so MinValue (-32768), Zero and MaxValue (32767) need no checks.
            this.Value = value;
        }

        /// <summary>
        /// Gets the primitive value.
        /// </summary>
        public short Value { get; }

        /// <inheritdoc />
        public DataType Type => DataType.Short;

        /// <inheritdoc />
        public override string ToString()
        {
            return Value.AsString();
        }

        #region Equals and GetHashCode override

        /// <inheritdoc />
        public override int GetHashCode()
        {
            return this.Value.GetHashCode();
        }

        /// <inheritdoc />
        public override bool Equals(object obj)
        {
            // Only a boxed short or Short can match: Equals((object)5) is false because the
            // literal 5 boxes as int.
            if (obj is short shortValue)
            {
                return this.Value == shortValue;
            }
            if (obj is Short dataTypeShort)
            {
                return this.Value == dataTypeShort.Value;
            }
            return false;
        }

        /// <inheritdoc />
        public bool Equals(short other)
        {
            return this.Value == other;
        }

        /// <inheritdoc />
        public bool Equals(Short other)
        {
            return this.Value == other.Value;
        }

        /// <inheritdoc />
        public int CompareTo(Short other)
        {
            // Ordering is numeric and signed, so -1 sorts before 0.
            return this.Value.CompareTo(other.Value);
        }

        /// <inheritdoc />
        public int CompareTo(short other)
        {
            return this.Value.CompareTo(other);
        }

        #endregion

        #region Conversions

        /// <inheritdoc />
        public static implicit operator Short(byte value)
        {
            // Every byte (0 through 255) fits in a short, which is why this conversion, and the
            // UnsignedByte one, can be implicit.
            return new Short(value);
        }

        /// <inheritdoc />
        public static explicit operator Short(Double value)
        {
            return new Short((short)value.Value);
        }

        /// <inheritdoc />
        public static explicit operator Short(double value)
        {
            // Casting from floating point drops the fraction toward zero, e.g. 2.9 gives 2 and
            // -2.9 gives -2; the Double and Float wrappers above take the same path through their
            // values.
            return new Short((short)value);
        }

        /// <inheritdoc />
        public static explicit operator Short(Float value)
        {
            return new Short((short)value.Value);
        }

        /// <inheritdoc />
        public static explicit operator Short(float value)
        {
            return new Short((short)value);
        }

        /// <inheritdoc />
        public static explicit operator Short(Long value)
        {
            return new Short((short)value.Value);
        }

        /// <inheritdoc />
        public static explicit operator byte(Short value)
        {
            // In an unchecked context only the low byte survives, e.g. -1 becomes 255 and 300
            // becomes 44.
            return (byte)value.Value;
        }

        /// <inheritdoc />
        public static explicit operator double(Short value)
        {
            // Widening to double, float, long or int keeps every short exact.
            return value.Value;
        }

        /// <inheritdoc />
        public static explicit operator float(Short value)
        {
            return value.Value;
        }

        /// <inheritdoc />
        public static explicit operator long(Short value)
        {
            return value.Value;
        }

        /// <inheritdoc />
        public static explicit operator sbyte(Short value)
        {
            // In an unchecked context 200 becomes -56, since only the low eight bits are kept and
            // read as signed.
            return (sbyte)value.Value;
        }

        /// <inheritdoc />
        public static implicit operator short(Short value)
        {
            return value.Value;
        }

        /// <inheritdoc />
        public static implicit operator Short(short value)
        {
            return new Short(value);
        }

        /// <inheritdoc />
        public static explicit operator int(Short value)
        {
            return value.Value;
        }

        /// <inheritdoc />
        public static explicit operator uint(Short value)
        {
            // Negative values wrap in an unchecked context, e.g. -1 becomes 4294967295 as uint,
            // 18446744073709551615 as ulong and 65535 as ushort.
            return (uint)value.Value;
        }

        /// <inheritdoc />
        public static explicit operator ulong(Short value)
        {
            return (ulong)value.Value;
        }

        /// <inheritdoc />
        public static explicit operator ushort(Short value)
        {
            return (ushort)value.Value;
        }

        /// <inheritdoc />
        public static explicit operator Short(int value)
        {
            // Narrowing keeps the low 16 bits in an unchecked context, e.g. 70000 becomes 4464 and
            // 40000 becomes -25536.
            return new Short((short)value);
        }

        /// <inheritdoc />
        public static explicit operator Short(uint value)
        {
            return new Short((short)value);
        }

        /// <inheritdoc />
        public static implicit operator Short(UnsignedByte value)
        {
            // Any unsigned byte fits in a short, so this conversion cannot change the number.
            return new Short(value.Value);
        }

        /// <inheritdoc />
        public static explicit operator Short(UnsignedLong value)
        {
            return new Short((short)value.Value);
        }

        /// <inheritdoc />
        public static explicit operator Short(UnsignedShort value)
        {
            return new Short((short)value.Value);
        }

        /// <inheritdoc />
        public static explicit operator Short(ushort value)
        {
            // Values above 32767 reappear as negatives in an unchecked context, e.g. 40000 becomes
            // -25536.
            return new Short((short)value);
        }
        #endregion

        #region operators

        /// <inheritdoc />
        public static Short operator ++(Short value)
        {
            // The arithmetic runs in int and is narrowed back, so in an unchecked context
            // incrementing 32767 gives -32768.
            return new Short((short) (value.Value + 1));
        }

        /// <inheritdoc />
        public static Short operator --(Short value)
        {
            // Likewise, decrementing -32768 gives 32767 in an unchecked context.
            return new Short((short) (value.Value - 1));
        }

        #region equality
        /// <inheritdoc />
        public static bool operator ==(Short left, Short right)
        {
            return left.Value == right.Value;
        }

        /// <inheritdoc />
        public static bool operator !=(Short left, Short right)
        {
            // The operators on two Shorts compare the wrapped values numerically, the same way as
            // CompareTo.
            return left.Value != right.Value;
        }
        /// <inheritdoc />
        public static bool operator <(Short left, Short right)
        {
            return left.Value < right.Value;
        }
        /// <inheritdoc />
        public static bool operator >(Short left, Short right)
        {
            return left.Value > right.Value;
        }
        /// <inheritdoc />
        public static bool operator <=(Short left, Short right)
        {
            return left.Value <= right.Value;
        }
        /// <inheritdoc />
        public static bool operator >=(Short left, Short right)
        {
            return left.Value >= right.Value;
        }
        #endregion

        #region short equality

        /// <inheritdoc />
        public static bool operator ==(Short left, short right)
        {
            // The mixed operators compare against a raw short without building a wrapper, in
            // either operand order.
            return left.Value == right;
        }

        /// <inheritdoc />
        public static bool operator !=(Short left, short right)
        {
            return left.Value != right;
        }
        /// <inheritdoc />
        public static bool operator <(Short left, short right)
        {
            return left.Value < right;
        }
        /// <inheritdoc />
        public static bool operator >(Short left, short right)
        {
            return left.Value > right;
        }
        /// <inheritdoc />
        public static bool operator <=(Short left, short right)
        {
            return left.Value <= right;
        }
        /// <inheritdoc />
        public static bool operator >=(Short left, short right)
        {
            return left.Value >= right;
        }
        #endregion

        #region reverse short equality
        /// <inheritdoc />
        public static bool operator ==(short left, Short right)
        {
            return left == right.Value;
        }

        /// <inheritdoc />
        public static bool operator !=(short left, Short right)
        {
            return left != right.Value;
        }
        /// <inheritdoc />
        public static bool operator <(short left, Short right)
        {
            return left < right.Value;
        }
        /// <inheritdoc />
        public static bool operator >(short left, Short right)
        {
            return left > right.Value;
        }
        /// <inheritdoc />
        public static bool operator <=(short left, Short right)
        {
            return left <= right.Value;
        }
        /// <inheritdoc />
        public static bool operator >=(short left, Short right)
        {
            return left >= right.Value;
        }
        #endregion
        #endregion

        /// <inheritdoc />
        public void Accept(IDataTypeVisitor visitor)
        {
            // Passes this value to the visitor as a single leaf; nothing nested is visited.
            visitor.Visit(this);
        }


        #region Explicit Implementation

        /// <summary>
        /// Reports Int16, so framework conversions treat this value as its underlying short.
        /// </summary>
        TypeCode IConvertible.GetTypeCode()
        {
            return this.Value.GetTypeCode();
        }

        bool IConvertible.ToBoolean(IFormatProvider provider)
        {
            return ((IConvertible)this.Value).ToBoolean(provider);
        }

        byte IConvertible.ToByte(IFormatProvider provider)
        {
            // The framework's short conversion applies here, so -1 or 256 to byte throws
            // OverflowException rather than wrapping.
            return ((IConvertible)this.Value).ToByte(provider);
        }

        char IConvertible.ToChar(IFormatProvider provider)
        {
            return ((IConvertible)this.Value).ToChar(provider);
        }

        DateTime IConvertible.ToDateTime(IFormatProvider provider)
        {
            // A short has no date meaning, so the framework throws InvalidCastException here.
            return ((IConvertible)this.Value).ToDateTime(provider);
        }

        decimal IConvertible.ToDecimal(IFormatProvider provider)
        {
            return ((IConvertible)this.Value).ToDecimal(provider);
        }

        double IConvertible.ToDouble(IFormatProvider provider)
        {
            return ((IConvertible)this.Value).ToDouble(provider);
        }

        short IConvertible.ToInt16(IFormatProvider provider)
        {
            return ((IConvertible)this.Value).ToInt16(provider);
        }

        int IConvertible.ToInt32(IFormatProvider provider)
        {
            return ((IConvertible)this.Value).ToInt32(provider);
        }

        long IConvertible.ToInt64(IFormatProvider provider)
        {
            return ((IConvertible)this.Value).ToInt64(provider);
        }

        sbyte IConvertible.ToSByte(IFormatProvider provider)
        {
            return ((IConvertible)this.Value).ToSByte(provider);
        }

        float IConvertible.ToSingle(IFormatProvider provider)
        {
            return ((IConvertible)this.Value).ToSingle(provider);
        }

        string IConvertible.ToString(IFormatProvider provider)
        {
            return this.Value.ToString(provider);
        }

        object IConvertible.ToType(Type conversionType, IFormatProvider provider)
        {
            return ((IConvertible)this.Value).ToType(conversionType, provider);
        }

        /// <summary>
        /// Negative values throw OverflowException through the framework, e.g. -1 to UInt16, unlike
        /// the explicit ushort cast operator, which wraps.
        /// </summary>
        ushort IConvertible.ToUInt16(IFormatProvider provider)
        {
            return ((IConvertible)this.Value).ToUInt16(provider);
        }

        uint IConvertible.ToUInt32(IFormatProvider provider)
        {
            return ((IConvertible)this.Value).ToUInt32(provider);
        }

        ulong IConvertible.ToUInt64(IFormatProvider provider)
        {
            return ((IConvertible)this.Value).ToUInt64(provider);
        }
        #endregion


        #region Explicit IConvertibleDataType

        Boolean IConvertibleDataType.ToBoolean()
        {
            // Zero maps to False; any other value, negative or positive, maps to True.
            return this.Value == 0 ? Boolean.False : Boolean.True;
        }

        Double IConvertibleDataType.ToDouble()
        {
            return new Double(this.Value);
        }

        EnumMember IConvertibleDataType.ToEnumMember()
        {
            // The target is built from a uint, so negatives throw; 0 through 32767 convert
            // exactly.
            if (this.Value < 0L)
            {
                throw new OverflowException("Value " + this.Value + " is too small for an enum member.");
            }
            return new EnumMember((uint)this.Value);
        }

        Float IConvertibleDataType.ToFloat()
        {
            return new Float(this.Value);
        }

        Long IConvertibleDataType.ToLong()
        {
            return new Long(this.Value);
        }

        OId IConvertibleDataType.ToOId()
        {
            // Every non-negative short fits an identifier, since 32767 is below 65535, so only
            // negatives need rejecting.
            if (this.Value < 0)
            {
                throw new OverflowException("Value " + this.Value + " is too small for an object ID.");
            }
            return new OId((ushort)this.Value);
        }

        Short IConvertibleDataType.ToShort()
        {
            // The value already has the target type, so this copy is returned unchanged.
            return this;
        }

        UnsignedByte IConvertibleDataType.ToUnsignedByte()
        {
            // Only 0 through 255 are accepted; -1 and 256 both throw.
            if (this.Value < 0 || this.Value > 255)
            {
                throw new OverflowException("Value " + this.Value + " is too small or too big for an unsigned byte.");
            }
            return new UnsignedByte((byte)this.Value);
        }

        UnsignedLong IConvertibleDataType.ToUnsignedLong()
        {
            // Negatives throw; a non-negative value is widened through uint before construction,
            // which keeps it exact.
            if (this.Value < 0L)
            {
                throw new OverflowException("Value " + this.Value + " is too small for an unsigned long.");
            }
            return new UnsignedLong((uint)this.Value);
        }

        UnsignedShort IConvertibleDataType.ToUnsignedShort()
        {
            // Negatives throw; 0 through 32767 convert exactly.
            if(this.Value < 0)
            {
                throw new OverflowException("Value " + this.Value + " is too small for an unsigned short.");
            }
            return new UnsignedShort((ushort)this.Value);
        }

        #endregion
    }
}
