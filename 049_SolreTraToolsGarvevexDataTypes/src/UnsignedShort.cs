using System;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.DataTypes {
    /// <summary>
    /// A fundamental Garvevex Data Type, an unsigned 16bit (2 byte) integer.
    /// </summary>
    public struct UnsignedShort: IPrimitiveDataTypeValue<UnsignedShort, UInt16>, IEquatableDataTypeValue<UnsignedShort>, IDataTypeValue, IDataTypeVisitable,
        IEquatable<UnsignedShort>, IComparable<UnsignedShort>, IConvertible, IComparable<UInt16>,
        IEquatable<UInt16>, IConvertibleDataType {
        /// <summary>
        /// The minimum value of an unsigned short. <see cref="System.UInt16.MinValue"/>.
        /// </summary>
        public static readonly UnsignedShort MinValue = new UnsignedShort(UInt16.MinValue);
        /// <summary>
        /// The maximum value of an unsigned short. <see cref="System.UInt16.MaxValue"/>.
        /// </summary>
        public static readonly UnsignedShort MaxValue = new UnsignedShort(UInt16.MaxValue);
        /// <summary>
        /// A zero value, this is here for completeness.
        /// </summary>
        public static readonly UnsignedShort Zero = new UnsignedShort(0);

        /// <summary>
        /// The underlying value of <see cref="UnsignedShort"/>
        /// </summary>
        public UInt16 Value { get; }

        /// <summary>
        /// Data Type Enumeration value.
        /// </summary>
        public DataType Type { get { return DataType.UnsignedShort; } }

        /// <summary>
        /// Initializes <see cref="UnsignedShort"/> instance with an underlying <param name="value"/>.
        /// </summary>
        /// <param name="value"></param>
        public UnsignedShort(UInt16 value) {
            // Every ushort is valid, so nothing is checked, and default(UnsignedShort) equals
            // Zero.
            Value = value;
        }

        #region ToString GetHash Equals CompareTo
        /// <summary>
        /// Calls <see cref="FormattingExtensions.AsString(IFormattable)"/>, which returns a <cref name="string"/> value
        /// of the underlying value, and is unique for all types that have a quivalent underlying value.
        /// </summary>
        /// <returns></returns>
        public override string ToString() {
            return ((IFormattable)Value).AsString();
        }

        /// <summary>
        /// <see cref="UInt16.GetHashCode"/> called on the underlying value.
        /// </summary>
        /// <returns></returns>
        public override int GetHashCode() {
            // Returns the same hash as the plain ushort, matching Equals, which accepts a boxed
            // ushort.
            return Value.GetHashCode();
        }

        /// <summary>
        /// First checks for equivalent type, then checks to see if the underlying values are equal.
        /// </summary>
        /// <param name="obj"></param>
        /// <returns></returns>
        public override bool Equals(Object obj) {
            // Only a boxed ushort or an UnsignedShort can match. A boxed int 5, uint 5 or
            // UnsignedLong 5 returns false, and null falls to the default case.
            switch(obj) {
                case ushort uInt16:
                    return Value == uInt16;
                case UnsignedShort unsignedShort:
                    return Value == unsignedShort.Value;
                default:
                    return false;
            }
        }

        /// <summary>
        /// Determines if the <see cref="Value"/> is equal to the <param name="other"/> value.
        /// </summary>
        /// <param name="other"></param>
        /// <returns>True if <see cref="Value"/> == <param name="other"/> </returns>
        public bool Equals(UInt16 other) {
            return Value == other;
        }

        /// <summary>
        /// Determines if the <see cref="Value"/> is equal to <param name="other"/>'s <see cref="Value"/>
        /// </summary>
        /// <param name="other"></param>
        /// <returns>True if <see cref="Value"/> == the other's <see cref="Value"/></returns>
        public bool Equals(UnsignedShort other) {
            return Value == other.Value;
        }


        /// <summary>
        /// Determines if the <see cref="Value"/> is > &lt; or = <param name="other"/>'s <see cref="Value"/>
        /// </summary>
        /// <param name="other"></param>
        /// <returns>If <see cref="Value"/> > the other's value a value greater than zero,
        /// if they are equal value equal to zero, or if <see cref="Value"/> &lt; the other's value
        /// value &lt; zero </returns>
        public int CompareTo(UnsignedShort other) {
            // Uses unsigned ordering, so 65535 sorts above 1.
            return Value.CompareTo(other.Value);
        }


        /// <summary>
        /// Determines if the <see cref="Value"/> is > &lt; or = <param name="other"/>
        /// </summary>
        /// <param name="other"></param>
        /// <returns>If <see cref="Value"/> > <param name="other"/> a value greater than zero,
        /// if they are equal value equal to zero, or if <see cref="Value"/> &lt; <param name="other"/>
        /// value &lt; zero </returns>
        public int CompareTo(UInt16 other) {
            return Value.CompareTo(other);
        }
        #endregion

        #region conversion
        /// <summary>
        /// Converts <param name="value"/> into an <see cref="UnsignedShort"/> if possible. Supports lossless conversions,
        /// from Unsigned types with a size equal to or smaller than <see cref="UnsignedShort"/>.
        /// </summary>
        /// <param name="value"></param>
        public static implicit operator UnsignedShort(Byte value) {
            // Widening from byte is implicit. The narrowing conversions below are explicit and
            // unchecked.
            return new UnsignedShort(value);
        }

        ///<summary>
        /// Explicit conversion operator from Double to UnsignedShort
        ///</summary>
        public static explicit operator UnsignedShort(Double value) {
            // Double here is the data type with its own Value, not the built-in double. The
            // fraction is truncated toward zero, and the range is not checked.
            return new UnsignedShort((UInt16)value.Value);
        }

        ///<summary>
        /// Explicit conversion operator from double to UnsignedShort
        ///</summary>
        public static explicit operator UnsignedShort(double value) {
            // Truncates toward zero, so 42.7 becomes 42. Values outside 0 to 65535 are not
            // rejected here.
            return new UnsignedShort((UInt16)value);
        }

        ///<summary>
        /// Explicit conversion operator from Float to UnsignedShort
        ///</summary>
        public static explicit operator UnsignedShort(Float value) {
            // Same truncation as the double overloads, with no range check.
            return new UnsignedShort((UInt16)value.Value);
        }

        ///<summary>
        /// Explicit conversion operator from float to UnsignedShort
        ///</summary>
        public static explicit operator UnsignedShort(float value) {
            return new UnsignedShort((UInt16)value);
        }

        ///<summary>
        /// Explicit conversion operator from Long to UnsignedShort
        ///</summary>
        public static explicit operator UnsignedShort(Long value) {
            // Keeps only the low 16 bits, so negative and out-of-range values wrap rather than
            // fail.
            return new UnsignedShort((UInt16)value.Value);
        }

        ///<summary>
        /// Explicit conversion operator from Short to UnsignedShort
        ///</summary>
        public static explicit operator UnsignedShort(Short value) {
            // Bits are reinterpreted, so -1 becomes 65535.
            return new UnsignedShort((UInt16)value.Value);
        }

        ///<summary>
        /// Explicit conversion operator from short to UnsignedShort
        ///</summary>
        public static explicit operator UnsignedShort(short value) {
            // Bits are reinterpreted: -1 becomes 65535, and -32768 becomes 32768.
            return new UnsignedShort((UInt16)value);
        }

        ///<summary>
        /// Explicit conversion operator from int to UnsignedShort
        ///</summary>
        public static explicit operator UnsignedShort(Int32 value) {
            // Keeps the low 16 bits: -1 becomes 65535, and 70000 becomes 4464.
            return new UnsignedShort((UInt16)value);
        }

        ///<summary>
        /// Explicit conversion operator from uint to UnsignedShort
        ///</summary>
        public static explicit operator UnsignedShort(UInt32 value) {
            // Keeps the low 16 bits, so 70000 becomes 4464.
            return new UnsignedShort((UInt16)value);
        }

        /// <summary>
        /// Implicit conversion operator from <see cref="UnsignedByte"/> to <see cref="UnsignedShort"/>
        /// </summary>
        /// <param name="value"></param>
        public static implicit operator UnsignedShort(UnsignedByte value) {
            return new UnsignedShort(value.Value);
        }

        ///<summary>
        /// Explicit conversion operator from <see cref="UnsignedLong"/> to <see cref="UnsignedShort"/>
        ///</summary>
        public static explicit operator UnsignedShort(UnsignedLong value) {
            // Truncates like the uint overload. UnsignedLong's ToUnsignedShort is the checked path
            // that throws above 65535.
            return new UnsignedShort((ushort)value.Value);
        }

        ///<summary>
        /// Explicit conversion operator from <see cref="UnsignedShort"/> to unsigned Byte
        ///</summary>
        public static explicit operator Byte(UnsignedShort value) {
            // Keeps only the low 8 bits, so 300 becomes 44. IConvertible.ToByte throws instead.
            return (Byte)value.Value;
        }

        ///<summary>
        /// Explicit conversion operator from <see cref="UnsignedShort"/> to double
        ///</summary>
        public static explicit operator double(UnsignedShort value) {
            // Lossless despite being explicit, since every ushort fits in a double.
            return value.Value;
        }

        ///<summary>
        /// Explicit conversion operator from <see cref="UnsignedShort"/> to float
        ///</summary>
        public static explicit operator float(UnsignedShort value) {
            return value.Value;
        }

        ///<summary>
        /// Explicit conversion operator from <see cref="UnsignedShort"/> to long
        ///</summary>
        public static explicit operator long(UnsignedShort value) {
            return (long)value.Value;
        }

        ///<summary>
        /// Explicit conversion operator from <see cref="UnsignedShort"/> to signed Byte
        ///</summary>
        public static explicit operator sbyte(UnsignedShort value) {
            // Keeps the low 8 bits as a signed value, so 200 becomes -56.
            return (sbyte)value.Value;
        }

        ///<summary>
        /// Explicit conversion operator from <see cref="UnsignedShort"/> to short
        ///</summary>
        public static explicit operator short(UnsignedShort value) {
            // Values above 32767 come back negative, so 40000 becomes -25536.
            return (short)value.Value;
        }

        ///<summary>
        /// Explicit conversion operator from <see cref="UnsignedShort"/> to Int32
        ///</summary>
        public static explicit operator int(UnsignedShort value) {
            // Lossless, since every ushort fits in an int.
            return (int)value.Value;
        }

        ///<summary>
        /// Explicit conversion operator from <see cref="UnsignedShort"/> to UInt32
        ///</summary>
        public static explicit operator uint(UnsignedShort value) {
            return value.Value;
        }

        ///<summary>
        /// Explicit conversion operator from <see cref="UnsignedShort"/> to UInt64
        ///</summary>
        public static explicit operator ulong(UnsignedShort value) {
            return value.Value;
        }

        ///<summary>
        /// Implicit conversion operator from <see cref="UnsignedShort"/> to UInt16
        ///</summary>
        public static implicit operator ushort(UnsignedShort value) {
            // The conversion is implicit in both directions with ushort, which is why the mixed
            // ushort comparison operators below exist.
            return value.Value;
        }

        ///<summary>
        /// Implicit conversion operator from UInt16 to <see cref="UnsignedShort"/>
        /// </summary>
        public static implicit operator UnsignedShort(UInt16 value) {
            return new UnsignedShort(value);
        }
        #endregion

        #region arithmetic

        #region unary
        ///<summary>
        /// Increment operator.
        /// </summary>
        public static UnsignedShort operator ++(UnsignedShort value) {
            // ushort arithmetic is done in int, so the cast back is required, and it wraps
            // MaxValue + 1 (65536) to 0. This type declares no binary arithmetic, so a + b on two
            // values goes through the implicit ushort conversion and yields an int.
            return new UnsignedShort((UInt16)(value.Value + 1));
        }

        ///<summary>
        /// Decrement operator.
        /// </summary>
        public static UnsignedShort operator --(UnsignedShort value) {
            // 0 - 1 is -1 as an int, and the cast wraps it to 65535.
            return new UnsignedShort((UInt16)(value.Value - 1));
        }
        #endregion

        #region binary
        ///<summary>
        /// Equality operator.
        /// </summary>
        public static bool operator ==(UnsignedShort left, UnsignedShort right) {
            // Gives the same result as Equals(UnsignedShort). Keep it in step with GetHashCode.
            return left.Value == right.Value;
        }

        ///<summary>
        /// Inequality operator.
        /// </summary>
        public static bool operator !=(UnsignedShort left, UnsignedShort right) {
            return left.Value != right.Value;
        }

        ///<summary>
        /// Less-than operator.
        /// </summary>
        public static bool operator <(UnsignedShort left, UnsignedShort right) {
            return left.Value < right.Value;
        }

        ///<summary>
        /// Greater-than operator.
        /// </summary>
        public static bool operator >(UnsignedShort left, UnsignedShort right) {
            return left.Value > right.Value;
        }

        ///<summary>
        /// Less-than-or-equal-to operator.
        /// </summary>
        public static bool operator <=(UnsignedShort left, UnsignedShort right) {
            return left.Value <= right.Value;
        }

        ///<summary>
        /// Greater-than-or-equal-to operator.
        /// </summary>
        public static bool operator >=(UnsignedShort left, UnsignedShort right) {
            return left.Value >= right.Value;
        }

        ///<summary>
        /// Equality operator.
        /// </summary>
        public static bool operator ==(UnsignedShort left, UInt16 right) {
            // This exact-match overload makes a comparison with a ushort bind here. Otherwise it
            // would be ambiguous between this operator and the built-in one reached through the
            // implicit conversions.
            return left.Value == right;
        }

        ///<summary>
        /// Inequality operator.
        /// </summary>
        public static bool operator !=(UnsignedShort left, UInt16 right) {
            return left.Value != right;
        }

        ///<summary>
        /// Less-than operator.
        /// </summary>
        public static bool operator <(UnsignedShort left, UInt16 right) {
            return left.Value < right;
        }

        ///<summary>
        /// Greater-than operator.
        /// </summary>
        public static bool operator >(UnsignedShort left, UInt16 right) {
            return left.Value > right;
        }

        ///<summary>
        /// Less-than-or-equal-to operator.
        /// </summary>
        public static bool operator <=(UnsignedShort left, UInt16 right) {
            return left.Value <= right;
        }

        ///<summary>
        /// Greater-than-or-equal-to operator.
        /// </summary>
        public static bool operator >=(UnsignedShort left, UInt16 right) {
            return left.Value >= right;
        }

        ///<summary>
        /// Equality operator.
        /// </summary>
        public static bool operator ==(UInt16 left, UnsignedShort right) {
            // Mirrors the overloads above for a ushort on the left side.
            return left == right.Value;
        }

        ///<summary>
        /// Inequality operator.
        /// </summary>
        public static bool operator !=(UInt16 left, UnsignedShort right) {
            return left != right.Value;
        }

        ///<summary>
        /// Less-than operator.
        /// </summary>
        public static bool operator <(UInt16 left, UnsignedShort right) {
            return left < right.Value;
        }

        ///<summary>
        /// Greater-than operator.
        /// </summary>
        public static bool operator >(UInt16 left, UnsignedShort right) {
            return left > right.Value;
        }

        ///<summary>
        /// Less-than-or-equal-to operator.
        /// </summary>
        public static bool operator <=(UInt16 left, UnsignedShort right) {
            return left <= right.Value;
        }

        ///<summary>
        /// Greater-than-or-equal-to operator.
        /// </summary>
        public static bool operator >=(UInt16 left, UnsignedShort right) {
            return left >= right.Value;
        }
        #endregion

        #endregion

        #region Visitor
        /// <summary>
        /// Accepts a visitor.
        /// </summary>
        /// <param name="visitor"></param>
        public void Accept(IDataTypeVisitor visitor) {
            // The UnsignedShort Visit overload is chosen from the static type of this. A null
            // visitor throws NullReferenceException.
            visitor.Visit(this);
        }
        #endregion

        #region IConvertible
        /// <summary>
        /// Return the underlying value's typecode
        /// </summary>
        TypeCode IConvertible.GetTypeCode() {
            // Reports TypeCode.UInt16, so Convert treats this value like a plain ushort.
            return Value.GetTypeCode();
        }


        /// <summary>
        /// Calls ToBoolean on the underling value
        /// </summary>
        bool IConvertible.ToBoolean(IFormatProvider provider) {
            return ((IConvertible)Value).ToBoolean(provider);
        }

        /// <summary>
        /// Calls ToByte on the underling value
        /// </summary>
        byte IConvertible.ToByte(IFormatProvider provider) {
            // Throws OverflowException above 255, where the explicit Byte operator truncates.
            return ((IConvertible)Value).ToByte(provider);
        }

        /// <summary>
        /// Calls ToChar on the underling value
        /// </summary>
        char IConvertible.ToChar(IFormatProvider provider) {
            // Every ushort fits in a char, so this does not overflow.
            return ((IConvertible)Value).ToChar(provider);
        }

        /// <summary>
        /// Calls ToDateTime on the underling value
        /// </summary>
        DateTime IConvertible.ToDateTime(IFormatProvider provider) {
            // ushort does not support conversion to DateTime, so this always throws
            // InvalidCastException.
            return ((IConvertible)Value).ToDateTime(provider);
        }

        /// <summary>
        /// Calls ToDecimal on the underling value
        /// </summary>
        decimal IConvertible.ToDecimal(IFormatProvider provider) {
            return ((IConvertible)Value).ToDecimal(provider);
        }

        /// <summary>
        /// Calls ToDouble on the underling value
        /// </summary>
        double IConvertible.ToDouble(IFormatProvider provider) {
            return ((IConvertible)Value).ToDouble(provider);
        }

        /// <summary>
        /// Calls ToInt16 on the underling value
        /// </summary>
        short IConvertible.ToInt16(IFormatProvider provider) {
            // Throws OverflowException above 32767, where the explicit short operator wraps.
            return ((IConvertible)Value).ToInt16(provider);
        }

        /// <summary>
        /// Calls ToInt32 on the underling value
        /// </summary>
        int IConvertible.ToInt32(IFormatProvider provider) {
            return ((IConvertible)Value).ToInt32(provider);
        }

        /// <summary>
        /// Calls ToInt64 on the underling value
        /// </summary>
        long IConvertible.ToInt64(IFormatProvider provider) {
            return ((IConvertible)Value).ToInt64(provider);
        }

        /// <summary>
        /// Calls ToSByte on the underling value
        /// </summary>
        sbyte IConvertible.ToSByte(IFormatProvider provider) {
            // Throws OverflowException above 127, where the explicit sbyte operator wraps.
            return ((IConvertible)Value).ToSByte(provider);
        }

        /// <summary>
        /// Calls ToSingle on the underling value
        /// </summary>
        float IConvertible.ToSingle(IFormatProvider provider) {
            return ((IConvertible)Value).ToSingle(provider);
        }

        /// <summary>
        /// Calls ToString with <param name="provider"/> on the underlying value
        /// </summary>
        /// <param name="provider"></param>
        /// <returns></returns>
        string IConvertible.ToString(IFormatProvider provider) {
            // Formats the ushort directly with the provider rather than going through AsString.
            return Value.ToString(provider);
        }

        /// <summary>
        /// Calls ToType on the underlying value
        /// </summary>
        /// <param name="conversionType"></param>
        /// <param name="provider"></param>
        /// <returns></returns>
        object IConvertible.ToType(Type conversionType, IFormatProvider provider) {
            return ((IConvertible)Value).ToType(conversionType, provider);
        }

        /// <summary>
        /// Calls ToUInt16 on the underling value
        /// </summary>
        ushort IConvertible.ToUInt16(IFormatProvider provider) {
            return ((IConvertible)Value).ToUInt16(provider);
        }

        /// <summary>
        /// Calls ToUInt32 on the underling value
        /// </summary>
        uint IConvertible.ToUInt32(IFormatProvider provider) {
            return ((IConvertible)Value).ToUInt32(provider);
        }

        /// <summary>
        /// Calls ToUInt64 on the underling value
        /// </summary>
        ulong IConvertible.ToUInt64(IFormatProvider provider) {
            return ((IConvertible)Value).ToUInt64(provider);
        }


        /// <summary>
        /// True if value is non 0, false otherwise
        /// </summary>
        Boolean IConvertibleDataType.ToBoolean() {
            // Any non-zero value maps to True.
            return Value == 0 ? Boolean.False : Boolean.True;
        }

        /// <summary>
        /// Attempts conversion to a Double
        /// </summary>
        Double IConvertibleDataType.ToDouble() {
            return new Double(Value);
        }

        /// <summary>
        /// Attempts conversion to an Enum
        /// </summary>
        /// <returns></returns>
        EnumMember IConvertibleDataType.ToEnumMember() {
            // Widened to uint to reach the same EnumMember constructor that UnsignedLong uses. No
            // value is lost.
            return new EnumMember((UInt32)Value);
        }

        /// <summary>
        /// Attempts conversion to a Float
        /// </summary>
        Float IConvertibleDataType.ToFloat() {
            return new Float(Value);
        }

        /// <summary>
        /// Attempts conversion to a Long
        /// </summary>
        Long IConvertibleDataType.ToLong() {
            // No guard is needed, because 65535 is well inside the Int32 range that UnsignedLong
            // checks before building a Long.
            return new Long(Value);
        }

        /// <summary>
        /// Attempts conversion to an OId
        /// </summary>
        OId IConvertibleDataType.ToOId() {
            // No guard is needed, unlike in UnsignedLong, because the value is already 16-bit.
            return new OId(Value);
        }

        /// <summary>
        /// Attempts conversion to a Short
        /// </summary>
        Short IConvertibleDataType.ToShort() {
            // The limit is 32767, so 32768 throws rather than wrapping to -32768.
            if(Value > Int16.MaxValue)
                throw new OverflowException($"Value {Value} is too big for a short.");
            return new Short((Int16)Value);
        }

        /// <summary>
        /// Attempts conversion to an unsigned byte
        /// </summary>
        UnsignedByte IConvertibleDataType.ToUnsignedByte() {
            // The limit is 255, so 256 throws, whereas the explicit Byte operator would return 0.
            if(Value > Byte.MaxValue) {
                throw new OverflowException($"Value {Value} is too big for an unsigned byte.");
            }
            return new UnsignedByte((Byte)Value);
        }

        /// <summary>
        /// Attempts conversion to an unsighned long
        /// </summary>
        UnsignedLong IConvertibleDataType.ToUnsignedLong() {
            // Widening, so every value fits and nothing needs checking.
            return new UnsignedLong(Value);
        }

        /// <summary>
        /// Attempts conversion to an unsigned short
        /// </summary>
        UnsignedShort IConvertibleDataType.ToUnsignedShort() {
            // Already the target type, so this returns a copy of this struct.
            return this;
        }
        #endregion
    }
}
