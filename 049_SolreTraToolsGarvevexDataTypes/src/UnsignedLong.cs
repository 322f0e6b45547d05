using System;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.DataTypes {
    /// <summary>
    /// A fundamental Garvevex Data Type, an unsigned 32bit (4 byte) integer.
    /// </summary>
    public struct UnsignedLong: IPrimitiveDataTypeValue<UnsignedLong, UInt32>, IEquatableDataTypeValue<UnsignedLong>, IDataTypeValue, IDataTypeVisitable,
        IEquatable<UnsignedLong>, IComparable<UnsignedLong>, IConvertible, IComparable<UInt32>,
        IEquatable<UInt32>, IConvertibleDataType {
        /// <summary>
        /// The minimum value of an unsigned long. <see cref="System.UInt32.MinValue"/>.
        /// </summary>
        public static readonly UnsignedLong MinValue = new UnsignedLong(UInt32.MinValue);
        /// <summary>
        /// The maximum value of an unsigned long. <see cref="System.UInt32.MaxValue"/>.
        /// </summary>
        public static readonly UnsignedLong MaxValue = new UnsignedLong(UInt32.MaxValue);
        /// <summary>
        /// A zero value, this is here for completeness.
        /// </summary>
        public static readonly UnsignedLong Zero = new UnsignedLong(0);

        /// <summary>
        /// The underlying value of <see cref="UnsignedLong"/>
        /// </summary>
        public UInt32 Value { get; }

        /// <summary>
        /// Data Type Enumeration value.
        /// </summary>
        public DataType Type { get { return DataType.UnsignedLong; } }

        /// <summary>
        /// Initializes <see cref="UnsignedLong"/> instance with an underlying <param name="value"/>.
        /// </summary>
        /// <param name="value"></param>
        public UnsignedLong(UInt32 value) {
            // The only constructor. Every uint bit pattern is valid, so nothing is checked, and
            // default(UnsignedLong) equals Zero.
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
        /// <see cref="UInt32.GetHashCode"/> called on the underlying value.
        /// </summary>
        /// <returns></returns>
        public override int GetHashCode() {
            // Returns the same hash as the plain uint, which keeps hashing consistent with Equals
            // accepting a boxed uint of the same value.
            return Value.GetHashCode();
        }

        /// <summary>
        /// First checks for equivalent type, then checks to see if the underlying values are equal.
        /// </summary>
        /// <param name="obj"></param>
        /// <returns></returns>
        public override bool Equals(object obj) {
            // Only a boxed uint or an UnsignedLong can match. A boxed int 5, ulong 5 or
            // UnsignedShort 5 returns false even though the numbers agree, and null falls to the
            // default case.
            switch(obj) {
                case uint uInt32:
                    return Value == uInt32;
                case UnsignedLong unsignedLong:
                    return Value == unsignedLong.Value;
                default:
                    return false;
            }
        }

        /// <summary>
        /// Determines if the <see cref="Value"/> is equal to the <param name="other"/> value.
        /// </summary>
        /// <param name="other"></param>
        /// <returns>True if <see cref="Value"/> == <param name="other"/> </returns>
        public bool Equals(UInt32 other) {
            return Value == other;
        }

        /// <summary>
        /// Determines if the <see cref="Value"/> is equal to <param name="other"/>'s <see cref="Value"/>
        /// </summary>
        /// <param name="other"></param>
        /// <returns>True if <see cref="Value"/> == the other's <see cref="Value"/></returns>
        public bool Equals(UnsignedLong other) {
            return Value == other.Value;
        }


        /// <summary>
        /// Determines if the <see cref="Value"/> is > &lt; or = <param name="other"/>'s <see cref="Value"/>
        /// </summary>
        /// <param name="other"></param>
        /// <returns>If <see cref="Value"/> > the other's value a value greater than zero,
        /// if they are equal value equal to zero, or if <see cref="Value"/> &lt; the other's value
        /// value &lt; zero </returns>
        public int CompareTo(UnsignedLong other) {
            // Uses unsigned ordering, so MaxValue sorts above Zero and no sign reinterpretation
            // takes place.
            return Value.CompareTo(other.Value);
        }


        /// <summary>
        /// Determines if the <see cref="Value"/> is > &lt; or = <param name="other"/>
        /// </summary>
        /// <param name="other"></param>
        /// <returns>If <see cref="Value"/> > <param name="other"/> a value greater than zero,
        /// if they are equal value equal to zero, or if <see cref="Value"/> &lt; <param name="other"/>
        /// value &lt; zero </returns>
        public int CompareTo(UInt32 other) {
            return Value.CompareTo(other);
        }
        #endregion

        #region conversion
        /// <summary>
        /// Converts <param name="value"/> into an <see cref="UnsignedLong"/> if possible. Supports lossless conversions,
        /// from Unsigned types with a size equal to or smaller than <see cref="UnsignedLong"/>.
        /// </summary>
        /// <param name="value"></param>
        public static implicit operator UnsignedLong(Byte value) {
            // Widening conversions are implicit because every source value fits. The narrowing
            // ones below are explicit and unchecked.
            return new UnsignedLong(value);
        }

        ///<summary>
        /// Explicit conversion operator from Double to UnsignedLong
        ///</summary>
        public static explicit operator UnsignedLong(Double value) {
            // Double here is the data type with its own Value, separate from the built-in double
            // overload that follows. The fraction is truncated toward zero, so 3.9 becomes 3, and
            // the range is not checked here.
            return new UnsignedLong((UInt32)value.Value);
        }

        ///<summary>
        /// Explicit conversion operator from double to UnsignedLong
        ///</summary>
        public static explicit operator UnsignedLong(double value) {
            // Truncates toward zero, so 42.7 becomes 42. Values below 0 or above 4294967295 are
            // not rejected here.
            return new UnsignedLong((UInt32)value);
        }

        ///<summary>
        /// Explicit conversion operator from Float to UnsignedLong
        ///</summary>
        public static explicit operator UnsignedLong(Float value) {
            // Same truncation toward zero as the double overloads, with no range check.
            return new UnsignedLong((UInt32)value.Value);
        }

        ///<summary>
        /// Explicit conversion operator from float to UnsignedLong
        ///</summary>
        public static explicit operator UnsignedLong(float value) {
            return new UnsignedLong((UInt32)value);
        }

        ///<summary>
        /// Explicit conversion operator from Long to UnsignedLong
        ///</summary>
        public static explicit operator UnsignedLong(Long value) {
            // Reinterprets the bits, so a negative value wraps to a large one instead of failing.
            return new UnsignedLong((UInt32)value.Value);
        }

        ///<summary>
        /// Explicit conversion operator from Short to UnsignedLong
        ///</summary>
        public static explicit operator UnsignedLong(Short value) {
            // Sign extension happens before the reinterpretation, so -1 becomes 4294967295, not
            // 65535.
            return new UnsignedLong((UInt32)value.Value);
        }

        ///<summary>
        /// Explicit conversion operator from short to UnsignedLong
        ///</summary>
        public static explicit operator UnsignedLong(short value) {
            // Same as the Short overload: -1 becomes 4294967295.
            return new UnsignedLong((UInt32)value);
        }

        ///<summary>
        /// Explicit conversion operator from int to UnsignedLong
        ///</summary>
        public static explicit operator UnsignedLong(Int32 value) {
            // Bits are reinterpreted: -1 becomes 4294967295 and Int32.MinValue becomes 2147483648.
            return new UnsignedLong((UInt32)value);
        }

        ///<summary>
        /// Implicit conversion operator from <see cref="UInt32"/> to  <see cref="UnsignedLong"/>
        /// </summary>
        public static implicit operator UnsignedLong(UInt32 value) {
            return new UnsignedLong(value);
        }

        /// <summary>
        /// Implicit conversion operator from <see cref="UnsignedByte"/> to <see cref="UnsignedLong"/>
        /// </summary>
        /// <param name="value"></param>
        public static implicit operator UnsignedLong(UnsignedByte value) {
            return new UnsignedLong(value.Value);
        }


        ///<summary>
        /// Explicit conversion operator from UnsignedLong to unsigned Byte
        ///</summary>
        public static explicit operator Byte(UnsignedLong value) {
            // Keeps only the low 8 bits, so 300 becomes 44. IConvertible.ToByte throws instead.
            return (Byte)value.Value;
        }

        ///<summary>
        /// Explicit conversion operator from UnsignedLong to double
        ///</summary>
        public static explicit operator double(UnsignedLong value) {
            return value.Value;
        }

        ///<summary>
        /// Explicit conversion operator from UnsignedLong to float
        ///</summary>
        public static explicit operator float(UnsignedLong value) {
            // A float holds 24 significant bits, so large values round: 16777217 becomes 16777216.
            return value.Value;
        }

        ///<summary>
        /// Explicit conversion operator from UnsignedLong to long
        ///</summary>
        public static explicit operator long(UnsignedLong value) {
            // Lossless despite being explicit, since every uint fits in a long.
            return (long)value.Value;
        }

        ///<summary>
        /// Explicit conversion operator from UnsignedLong to signed Byte
        ///</summary>
        public static explicit operator sbyte(UnsignedLong value) {
            // Keeps the low 8 bits as a signed value, so 200 becomes -56.
            return (sbyte)value.Value;
        }

        ///<summary>
        /// Explicit conversion operator from UnsignedLong to short
        ///</summary>
        public static explicit operator short(UnsignedLong value) {
            // Keeps the low 16 bits as a signed value, so 40000 becomes -25536.
            return (short)value.Value;
        }

        ///<summary>
        /// Explicit conversion operator from UnsignedLong to Int32
        ///</summary>
        public static explicit operator int(UnsignedLong value) {
            // Values above Int32.MaxValue come back negative: 3000000000 becomes -1294967296.
            return (int)value.Value;
        }

        ///<summary>
        /// Implicit conversion operator from <see cref="UnsignedLong"/> to UInt32
        ///</summary>
        public static implicit operator uint(UnsignedLong value) {
            // The conversion is implicit in both directions with uint, which is why the mixed uint
            // comparison operators further down exist.
            return value.Value;
        }

        ///<summary>
        /// Explicit conversion operator from UnsignedLong to UInt64
        ///</summary>
        public static explicit operator ulong(UnsignedLong value) {
            return value.Value;
        }

        ///<summary>
        /// Explicit conversion operator from UnsignedLong to UInt16
        ///</summary>
        public static explicit operator ushort(UnsignedLong value) {
            // Keeps the low 16 bits, so 70000 becomes 4464.
            return (ushort)value.Value;
        }

        ///<summary>
        /// Implicit conversion operator from <see cref="UnsignedShort"/> to <see cref="UnsignedLong"/>
        /// </summary>
        public static implicit operator UnsignedLong(UnsignedShort value) {
            return new UnsignedLong(value.Value);
        }

        ///<summary>
        /// Implicit conversion operator from UInt16 to <see cref="UnsignedLong"/>
        /// </summary>
        public static implicit operator UnsignedLong(UInt16 value) {
            return new UnsignedLong(value);
        }
        #endregion

        #region arithmetic

        #region unary
        ///<summary>
        /// Unary plus operator.
        /// </summary>
        public static UnsignedLong operator +(UnsignedLong value) {
            return new UnsignedLong(value.Value);
        }

        ///<summary>
        /// Bitwise negation operator.
        /// </summary>
        public static UnsignedLong operator ~(UnsignedLong value) {
            // Flips all 32 bits: ~Zero is MaxValue, and ~5 is 4294967290.
            return new UnsignedLong(~value.Value);
        }

        ///<summary>
        /// Increment operator.
        /// </summary>
        public static UnsignedLong operator ++(UnsignedLong value) {
            // Wraps in the default unchecked context, so incrementing MaxValue gives Zero.
            return new UnsignedLong(value.Value + 1);
        }

        ///<summary>
        /// Decrement operator.
        /// </summary>
        public static UnsignedLong operator --(UnsignedLong value) {
            // Decrementing Zero wraps to MaxValue, 4294967295.
            return new UnsignedLong(value.Value - 1);
        }
        #endregion

        #region binary
        ///<summary>
        /// Addition operator.
        /// </summary>
        public static UnsignedLong operator +(UnsignedLong left, UnsignedLong right) {
            // In an unchecked context this wraps modulo 2^32 rather than throwing, so 4294967295 +
            // 2 gives 1.
            return new UnsignedLong(left.Value + right.Value);
        }

        ///<summary>
        /// Subtraction operator.
        /// </summary>
        public static UnsignedLong operator -(UnsignedLong left, UnsignedLong right) {
            // Negative results wrap, so 3 - 5 gives 4294967294.
            return new UnsignedLong(left.Value - right.Value);
        }

        ///<summary>
        /// Multiplication operator.
        /// </summary>
        public static UnsignedLong operator *(UnsignedLong left, UnsignedLong right) {
            // The high bits of the product are lost, so 65536 * 65536 gives 0.
            return new UnsignedLong(left.Value * right.Value);
        }

        ///<summary>
        /// Division operator.
        /// </summary>
        public static UnsignedLong operator /(UnsignedLong left, UnsignedLong right) {
            // Integer division truncates, so 7 / 2 gives 3. A zero divisor throws
            // DivideByZeroException.
            return new UnsignedLong(left.Value / right.Value);
        }

        ///<summary>
        /// Division remainder operator.
        /// </summary>
        public static UnsignedLong operator %(UnsignedLong left, UnsignedLong right) {
            // A zero divisor throws DivideByZeroException, as it does for /.
            return new UnsignedLong(left.Value % right.Value);
        }

        ///<summary>
        /// Bitwise AND operator.
        /// </summary>
        public static UnsignedLong operator &(UnsignedLong left, UnsignedLong right) {
            return new UnsignedLong(left.Value & right.Value);
        }

        ///<summary>
        /// Bitwise OR operator.
        /// </summary>
        public static UnsignedLong operator |(UnsignedLong left, UnsignedLong right) {
            return new UnsignedLong(left.Value | right.Value);
        }

        ///<summary>
        /// Bitwise XOR operator.
        /// </summary>
        public static UnsignedLong operator ^(UnsignedLong left, UnsignedLong right) {
            return new UnsignedLong(left.Value ^ right.Value);
        }

        ///<summary>
        /// Bitwise right shift operator.
        /// </summary>
        public static UnsignedLong operator >>(UnsignedLong left, int right) {
            // The shift count is masked to its low 5 bits, so x >> 32 returns x unchanged and x >>
            // 33 equals x >> 1.
            return new UnsignedLong(left.Value >> right);
        }

        ///<summary>
        /// Bitwise left shift operator.
        /// </summary>
        public static UnsignedLong operator <<(UnsignedLong left, int right) {
            // Uses the same count masking as >>. Bits shifted past bit 31 are dropped, so
            // 0x80000001 << 1 gives 2.
            return new UnsignedLong(left.Value << right);
        }

        ///<summary>
        /// Equality operator.
        /// </summary>
        public static bool operator ==(UnsignedLong left, UnsignedLong right) {
            // Gives the same result as Equals(UnsignedLong). Both must stay in step with
            // GetHashCode.
            return left.Value == right.Value;
        }

        ///<summary>
        /// Inequality operator.
        /// </summary>
        public static bool operator !=(UnsignedLong left, UnsignedLong right) {
            return left.Value != right.Value;
        }

        ///<summary>
        /// Less-than operator.
        /// </summary>
        public static bool operator <(UnsignedLong left, UnsignedLong right) {
            return left.Value < right.Value;
        }

        ///<summary>
        /// Greater-than operator.
        /// </summary>
        public static bool operator >(UnsignedLong left, UnsignedLong right) {
            return left.Value > right.Value;
        }

        ///<summary>
        /// Less-than-or-equal-to operator.
        /// </summary>
        public static bool operator <=(UnsignedLong left, UnsignedLong right) {
            return left.Value <= right.Value;
        }

        ///<summary>
        /// Greater-than-or-equal-to operator.
        /// </summary>
        public static bool operator >=(UnsignedLong left, UnsignedLong right) {
            return left.Value >= right.Value;
        }

        ///<summary>
        /// Equality operator.
        /// </summary>
        public static bool operator ==(UnsignedLong left, UInt32 right) {
            // This exact-match overload makes a comparison with a uint bind here. Otherwise it
            // would be ambiguous between this operator and the built-in uint one, both reachable
            // through the implicit conversions.
            return left.Value == right;
        }

        ///<summary>
        /// Inequality operator.
        /// </summary>
        public static bool operator !=(UnsignedLong left, UInt32 right) {
            return left.Value != right;
        }

        ///<summary>
        /// Less-than operator.
        /// </summary>
        public static bool operator <(UnsignedLong left, UInt32 right) {
            return left.Value < right;
        }

        ///<summary>
        /// Greater-than operator.
        /// </summary>
        public static bool operator >(UnsignedLong left, UInt32 right) {
            return left.Value > right;
        }

        ///<summary>
        /// Less-than-or-equal-to operator.
        /// </summary>
        public static bool operator <=(UnsignedLong left, UInt32 right) {
            return left.Value <= right;
        }

        ///<summary>
        /// Greater-than-or-equal-to operator.
        /// </summary>
        public static bool operator >=(UnsignedLong left, UInt32 right) {
            return left.Value >= right;
        }

        ///<summary>
        /// Equality operator.
        /// </summary>
        public static bool operator ==(UInt32 left, UnsignedLong right) {
            // Mirrors the overloads above for a uint on the left side.
            return left == right.Value;
        }

        ///<summary>
        /// Inequality operator.
        /// </summary>
        public static bool operator !=(UInt32 left, UnsignedLong right) {
            return left != right.Value;
        }

        ///<summary>
        /// Less-than operator.
        /// </summary>
        public static bool operator <(UInt32 left, UnsignedLong right) {
            return left < right.Value;
        }

        ///<summary>
        /// Greater-than operator.
        /// </summary>
        public static bool operator >(UInt32 left, UnsignedLong right) {
            return left > right.Value;
        }

        ///<summary>
        /// Less-than-or-equal-to operator.
        /// </summary>
        public static bool operator <=(UInt32 left, UnsignedLong right) {
            return left <= right.Value;
        }

        ///<summary>
        /// Greater-than-or-equal-to operator.
        /// </summary>
        public static bool operator >=(UInt32 left, UnsignedLong right) {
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
            // Overload resolution on the visitor picks the UnsignedLong Visit method from the
            // static type of this. A null visitor throws NullReferenceException.
            visitor.Visit(this);
        }
        #endregion

        #region IConvertible
        /// <summary>
        /// Return the underlying value's typecode
        /// </summary>
        TypeCode IConvertible.GetTypeCode() {
            // Reports TypeCode.UInt32, so Convert and other IConvertible consumers treat this
            // value like a plain uint.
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
            // Unlike the explicit Byte operator, this throws OverflowException above 255 instead
            // of truncating.
            return ((IConvertible)Value).ToByte(provider);
        }

        /// <summary>
        /// Calls ToChar on the underling value
        /// </summary>
        char IConvertible.ToChar(IFormatProvider provider) {
            // Throws OverflowException above 65535, the largest char.
            return ((IConvertible)Value).ToChar(provider);
        }

        /// <summary>
        /// Calls ToDateTime on the underling value
        /// </summary>
        DateTime IConvertible.ToDateTime(IFormatProvider provider) {
            // uint does not support conversion to DateTime, so this always throws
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
            // Throws OverflowException above 32767, where the explicit short operator would wrap.
            return ((IConvertible)Value).ToInt16(provider);
        }

        /// <summary>
        /// Calls ToInt32 on the underling value
        /// </summary>
        int IConvertible.ToInt32(IFormatProvider provider) {
            // Throws OverflowException above Int32.MaxValue, where the explicit int operator would
            // return a negative number.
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
            // Throws OverflowException above 127, where the explicit sbyte operator would wrap.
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
            // Formats the uint directly with the provider rather than going through AsString.
            return Value.ToString(provider);
        }

        /// <summary>
        /// Calls ToType on the underlying value
        /// </summary>
        /// <param name="conversionType"></param>
        /// <param name="provider"></param>
        /// <returns></returns>
        object IConvertible.ToType(Type conversionType, IFormatProvider provider) {
            // The target is resolved by the uint's own IConvertible, so the built-in conversion
            // rules apply.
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
            // Any non-zero value, including MaxValue, maps to True.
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
            return new EnumMember(Value);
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
            // This guard keeps the Int32 cast from wrapping: 2147483647 passes, and 2147483648
            // throws.
            if(Value > Int32.MaxValue)
                throw new OverflowException($"Value {Value} is too big for a long.");
            return new Long((Int32)Value);
        }

        /// <summary>
        /// Attempts conversion to an OId
        /// </summary>
        OId IConvertibleDataType.ToOId() {
            // The object ID is built from a 16-bit value, so anything above 65535 throws rather
            // than being truncated by the cast.
            if(Value > UInt16.MaxValue) {
                throw new OverflowException($"Value {Value} is too big for an object ID.");
            }
            return new OId((UInt16)Value);
        }

        /// <summary>
        /// Attempts conversion to a Short
        /// </summary>
        Short IConvertibleDataType.ToShort() {
            // The limit is 32767, so 32768 throws rather than wrapping to -32768.
            if(Value > Int16.MaxValue) {
                throw new OverflowException($"Value {Value} is too big for a short.");
            }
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
            // Already the target type, so this returns a copy of this struct.
            return this;
        }

        /// <summary>
        /// Attempts conversion to an unsigned short
        /// </summary>
        UnsignedShort IConvertibleDataType.ToUnsignedShort() {
            // The limit is 65535, so 65536 throws, whereas the explicit UnsignedShort operator
            // would give 0.
            if(Value > UInt16.MaxValue) {
                throw new OverflowException($"Value {Value} is too big for an unsigned short.");
            }
            return new UnsignedShort((UInt16)Value);
        }
        #endregion
    }
}
