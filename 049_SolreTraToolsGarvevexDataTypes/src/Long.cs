using SolreTra.Tools.Useful.Extensions;
using System;

namespace SolreTra.Tools.Garvevex.DataTypes
{
	/// <summary>
	/// Represents a Signed 32-Bit Integer.
	/// </summary>
	public struct Long
		: IPrimitiveDataTypeValue<Long,int>, IConvertibleDataType
	{
		/// <summary>
		/// The minimum value of a long.
		/// </summary>
		public static readonly Long MinValue = new Long( -2147483648 );

		/// <summary>
		/// The maximum value of a long.
		/// </summary>
		public static readonly Long MaxValue = new Long( 2147483647 );

		/// <summary>
		/// A long that represents zero.
		/// </summary>
		public static readonly Long Zero = new Long( 0 );

		/// <summary>
		/// The long's value as an integer.
		/// </summary>
		public int Value { get; }

		/// <summary>
		/// Says that this is a long value.
		/// </summary>
		public DataType Type { get { return DataType.Long; } }

		/// <summary>
		/// Creates a new instance of the <see cref="Long"/> structure.
		/// </summary>
		/// <param name="value"> The value the structure should be initialized with. </param>
		public
		Long( int value )
		{
			// Any int is accepted, so the whole range from MinValue to MaxValue is valid and no
			// check is needed.
			this.Value = value;
		}

		#region Methods - Miscellaneous

		/// <summary>
		/// Formats the long as a string.
		/// </summary>
		/// <returns> The long as a formatted string. </returns>
		public override string ToString( )
		{
			return this.Value.AsString( );
		}

		/// <summary>
		/// Gets the hash code for the long.
		/// </summary>
		/// <returns> The long's hash code. </returns>
		public override int GetHashCode( )
		{
			// Gives the same hash as the bare int, which matches Equals(object) treating a boxed
			// int of the same value as equal.
			return this.Value.GetHashCode( );
		}

		/// <summary>
		/// Compares the long to an object.
		/// </summary>
		/// <param name="obj"> The object to compare the long to. </param>
		/// <returns> Whether the long is equal to the object. </returns>
		public override bool Equals( object obj )
		{
			// A boxed int of the same value counts as equal, so new Long(5).Equals(5) is true. The
			// reverse call 5.Equals(new Long(5)) is false because int's Equals only matches
			// another int.
			if( obj is Int32 ) {
				var unsignedByte = (int)obj;
                return this.Value == unsignedByte;
			} else if( obj is Long ) {
				var value = (Long)obj;
				return this.Value == value.Value;
			}
			// Null and boxed values of other numeric types, such as the long 5L, fall through to
			// false.
			return false;
		}

		/// <summary>
		/// Compares the long to an integer.
		/// </summary>
		/// <param name="other"> The integer to compare this long to. </param>
		/// <returns> Whether the long and the integer are equal. </returns>
		public bool Equals( int other )
		{
			return this.Value == other;
		}

		/// <summary>
		/// Compares the long to another long.
		/// </summary>
		/// <param name="other"> The other long to compare this long to. </param>
		/// <returns> Whether the longs are equal. </returns>
		public bool Equals( Long other )
		{
			return this.Value == other.Value;
		}

		/// <summary>
		/// Compares the long to another long and indicates their relative position in the
		/// sort order.
		/// </summary>
		/// <param name="other"> The other long to compare this long to. </param>
		/// <returns>
		/// Less than zero if this long is smaller than the other long. Zero if they are equal.
		/// Greater than zero if this long is greater than the other long.
		/// </returns>
		public int CompareTo( Long other )
		{
			// Follows int ordering, so MinValue sorts first and MaxValue last.
			return this.Value.CompareTo( other.Value );
		}

		/// <summary>
		/// Compares the long to an integer and indicates their relative position in the
		/// sort order.
		/// </summary>
		/// <param name="other"> The integer to compare this long to. </param>
		/// <returns>
		/// Less than zero if this long is smaller than the integer. Zero if they are equal.
		/// Greater than zero if this long is greater than the integer.
		/// </returns>
		public int CompareTo( int other )
		{
			return this.Value.CompareTo( other );
		}

		#endregion

		#region Operators

		/// <summary>
		/// Converts an unsigned byte to a long.
		/// </summary>
		/// <param name="value"> The unsigned byte to convert to a long. </param>
		/// <returns> A long that represents the unsigned byte. </returns>
		public static implicit operator Long( byte value )
		{
			// Every byte from 0 to 255 fits an int, so this conversion is implicit and never loses
			// data.
			return new Long( value );
		}

		/// <summary>
		/// Converts a double to a long.
		/// </summary>
		/// <param name="value"> The double to convert to a long. </param>
		/// <returns> A long that represents the double. </returns>
		public static explicit operator Long( Double value )
		{
			// The cast to int drops the fractional part, the same as the double overload below.
			return new Long( (int)value.Value );
		}

		/// <summary>
		/// Converts a double to a long.
		/// </summary>
		/// <param name="value"> The double to convert to a long. </param>
		/// <returns> A long that represents the double. </returns>
		public static explicit operator Long( double value )
		{
			// The cast truncates toward zero: 2.9 becomes 2 and -2.9 becomes -2. In an unchecked
			// context, a value outside the int range or NaN gives an unspecified result instead of
			// throwing.
			return new Long( (int)value );
		}

		/// <summary>
		/// Converts a float to a long.
		/// </summary>
		/// <param name="value"> The float to convert to a long. </param>
		/// <returns> A long that represents the float. </returns>
		public static explicit operator Long( Float value )
		{
			// Same truncating cast as the float overload below.
			return new Long( (int)value.Value );
		}

		/// <summary>
		/// Converts a float to a long.
		/// </summary>
		/// <param name="value"> The float to convert to a long. </param>
		/// <returns> A long that represents the float. </returns>
		public static explicit operator Long( float value )
		{
			// Truncates toward zero like the double overload. In an unchecked context, a float
			// outside the int range gives an unspecified result.
			return new Long( (int)value );
		}

		/// <summary>
		/// Converts a long to an unsigned byte.
		/// </summary>
		/// <param name="value"> The long to convert to an unsigned byte. </param>
		/// <returns> An unsigned byte that represents the long. </returns>
		public static explicit operator Byte( Long value )
		{
			// Keeps only the low 8 bits: 300 becomes 44 and -1 becomes 255.
			// IConvertibleDataType.ToUnsignedByte range-checks and throws instead.
			return (byte)value.Value;
		}

		/// <summary>
		/// Converts a long to a double.
		/// </summary>
		/// <param name="value"> The long to convert to a double. </param>
		/// <returns> An double that represents the long. </returns>
		public static explicit operator double( Long value )
		{
			// Every int is exactly representable as a double, so nothing is lost.
			return value.Value;
		}

		/// <summary>
		/// Converts a long to a float.
		/// </summary>
		/// <param name="value"> The long to convert to a float. </param>
		/// <returns> An float that represents the long. </returns>
		public static explicit operator float( Long value )
		{
			// A float holds only 24 bits of precision, so large values round: 16777217 becomes
			// 16777216.
			return value.Value;
		}

		/// <summary>
		/// Converts a long to a signed 64-bit integer.
		/// </summary>
		/// <param name="value"> The long to convert to a 64-bit integer. </param>
		/// <returns> A 64-bit integer that represents the long. </returns>
		public static explicit operator Int64( Long value )
		{
			// Widening with sign extension, so every value is kept.
			return value.Value;
		}

		/// <summary>
		/// Converts a long to a signed byte.
		/// </summary>
		/// <param name="value"> The long to convert to a signed byte. </param>
		/// <returns> A signed byte that represents the long. </returns>
		public static explicit operator SByte( Long value )
		{
			// Keeps the low 8 bits as signed: 200 becomes -56 and 128 becomes -128.
			return (sbyte)value.Value;
		}

		/// <summary>
		/// Converts a long to a signed 16-bit integer.
		/// </summary>
		/// <param name="value"> The long to convert to a 16-bit integer. </param>
		/// <returns> A 16-bit integer that represents the long. </returns>
		public static explicit operator Int16( Long value )
		{
			// Keeps the low 16 bits: 70000 becomes 4464 and 40000 becomes -25536.
			return (short)value.Value;
		}

		/// <summary>
		/// Converts a long to a signed 32-bit integer.
		/// </summary>
		/// <param name="value"> The long to convert to a 32-bit integer. </param>
		/// <returns> A 32-bit integer that represents the long. </returns>
		public static implicit operator int( Long value )
		{
			// Implicit because Value already is an int, so a Long can be passed wherever an int is
			// expected.
			return value.Value;
		}

		/// <summary>
		/// Converts a long to an unsigned 32-bit integer.
		/// </summary>
		/// <param name="value"> The long to convert to an unsigned 32-bit integer. </param>
		/// <returns> An unsigned 32-bit integer that represents the long. </returns>
		public static explicit operator UInt32( Long value )
		{
			// Reinterprets the bits: -1 becomes 4294967295. IConvertibleDataType.ToUnsignedLong
			// rejects negatives instead.
			return (uint)value.Value;
		}

		/// <summary>
		/// Converts a long to a unsigned 64-bit integer.
		/// </summary>
		/// <param name="value"> The long to convert to a unsigned 64-bit integer. </param>
		/// <returns> A unsigned 64-bit integer that represents the long. </returns>
		public static explicit operator UInt64( Long value )
		{
			// The int is sign-extended first, so -1 becomes 18446744073709551615 rather than
			// 4294967295.
			return (ulong)value.Value;
		}

		/// <summary>
		/// Converts a long to a unsigned 16-bit integer.
		/// </summary>
		/// <param name="value"> The long to convert to a unsigned 16-bit integer. </param>
		/// <returns> A unsigned 16-bit integer that represents the long. </returns>
		public static explicit operator UInt16( Long value )
		{
			// Keeps the low 16 bits: -1 becomes 65535 and 70000 becomes 4464.
			return (ushort)value.Value;
		}

		/// <summary>
		/// Converts a Garvevex short to a long.
		/// </summary>
		/// <param name="value"> The Garvevex short to convert to a long. </param>
		/// <returns> A long that represents the Garvevex short. </returns>
		public static implicit operator Long( Short value )
		{
			return new Long( value.Value );
		}

		/// <summary>
		/// Converts a signed 16-bit integer to a long.
		/// </summary>
		/// <param name="value"> The 16-bit integer to convert to a long. </param>
		/// <returns> A long that represents the 16-bit integer. </returns>
		public static implicit operator Long( short value )
		{
			// Every short fits an int, hence implicit.
			return new Long( value );
		}

		/// <summary>
		/// Converts a signed 32-bit integer to a long.
		/// </summary>
		/// <param name="value"> The 32-bit integer to convert to a long. </param>
		/// <returns> A long that represents the 32-bit integer. </returns>
		public static implicit operator Long( int value )
		{
			return new Long( value );
		}

		/// <summary>
		/// Converts an unsigned 32-bit integer to a long.
		/// </summary>
		/// <param name="value"> The unsigned 32-bit integer to convert to a long. </param>
		/// <returns> A long that represents the unsigned 32-bit integer. </returns>
		public static explicit operator Long( uint value )
		{
			// In an unchecked context, values above int.MaxValue wrap: 4294967295 becomes -1 and
			// 2147483648 becomes MinValue.
			return new Long( (int)value );
		}

		/// <summary>
		/// Converts an unsigned byte to a long.
		/// </summary>
		/// <param name="value"> The unsigned byte to convert to a long. </param>
		/// <returns> A long that represents the unsigned byte. </returns>
		public static implicit operator Long( UnsignedByte value )
		{
			return new Long( value.Value );
		}

		/// <summary>
		/// Converts an unsigned long to a long.
		/// </summary>
		/// <param name="value"> The unsigned long to convert to a long. </param>
		/// <returns> A long that represents the unsigned long. </returns>
		public static explicit operator Long( UnsignedLong value )
		{
			// In an unchecked context, a Value above int.MaxValue wraps to a negative number
			// instead of throwing.
			return new Long( (int)value.Value );
		}

		/// <summary>
		/// Converts an unsigned short to a long.
		/// </summary>
		/// <param name="value"> The unsigned short to convert to a long. </param>
		/// <returns> A long that represents the unsigned short. </returns>
		public static implicit operator Long( UnsignedShort value )
		{
			return new Long( value.Value );
		}

		/// <summary>
		/// Converts an unsigned 16-bit integer to a long.
		/// </summary>
		/// <param name="value"> The unsigned 16-bit integer to convert to a long. </param>
		/// <returns> A long that represents the unsigned 16-bit integer. </returns>
		public static implicit operator Long( ushort value )
		{
			// Every ushort from 0 to 65535 fits an int, hence implicit.
			return new Long( value );
		}

		/// <summary>
		/// Applies the unary plus operator (+) to a long.
		/// </summary>
		/// <param name="value"> The long the unary plus operator should be applied to. </param>
		/// <returns> value </returns>
		public static Long operator +( Long value )
		{
			// Long is a struct, so this new instance with the same value is equivalent to
			// returning value itself.
			return new Long( value.Value );
		}

		/// <summary>
		/// Applies the unary minus operator (-) to a long.
		/// </summary>
		/// <param name="value"> The long the unary minus operator should be applied to. </param>
		/// <returns> The negative of value. </returns>
		public static Long operator -( Long value )
		{
			// Negating MinValue overflows; in an unchecked context the result is MinValue again.
			return new Long( -value.Value );
		}

		/// <summary>
		/// Applies the logical negation operator (~) to a long.
		/// </summary>
		/// <param name="value">
		/// The long the unary logical negation operator should be applied to.
		/// </param>
		/// <returns> The bitwise negation of value. </returns>
		public static Long operator ~( Long value )
		{
			// The bitwise complement equals -x - 1: ~0 is -1 and ~5 is -6.
			return new Long( ~value.Value );
		}

		/// <summary>
		/// Increments a long by one.
		/// </summary>
		/// <param name="value"> The long to apply the increment operator to. </param>
		/// <returns> The value of value after it was incremented. </returns>
		public static Long operator ++( Long value )
		{
			// C# uses this operator for both prefix and postfix ++. In an unchecked context,
			// MaxValue wraps to MinValue.
			return new Long( value.Value + 1 );
		}

		/// <summary>
		/// Decrements a long by one.
		/// </summary>
		/// <param name="value"> The long to apply the decrement operator to. </param>
		/// <returns> The value of value after it was decremented. </returns>
		public static Long operator --( Long value )
		{
			// In an unchecked context, MinValue wraps to MaxValue.
			return new Long( value.Value - 1 );
		}

		/// <summary>
		/// Adds to longs together.
		/// </summary>
		/// <param name="left">
		/// The first long that should be applied to the addition operator.
		/// </param>
		/// <param name="right">
		/// The second long that should be applied to the addition operator.
		/// </param>
		/// <returns> The sum of the two longs. </returns>
		public static Long operator +( Long left, Long right )
		{
			// In an unchecked context overflow wraps silently: MaxValue + 1 gives MinValue.
			// Convert to Int64 first when a sum may leave the int range.
			return new Long( left.Value + right.Value );
		}

		/// <summary>
		/// Subtracts two longs.
		/// </summary>
		/// <param name="left">
		/// The first long that should be applied to the subtraction operator.
		/// </param>
		/// <param name="right">
		/// The second long that should be applied to the subtraction operator.
		/// </param>
		/// <returns> The difference between the two longs. </returns>
		public static Long operator -( Long left, Long right )
		{
			// Wraps like addition: in an unchecked context, MinValue - 1 gives MaxValue.
			return new Long( left.Value - right.Value );
		}

		/// <summary>
		/// Multiplies two longs.
		/// </summary>
		/// <param name="left">
		/// The first long that should be applied to the multiplication operator.
		/// </param>
		/// <param name="right">
		/// The second long that should be applied to the multiplication operator.
		/// </param>
		/// <returns> The product of the two longs. </returns>
		public static Long operator *( Long left, Long right )
		{
			// In an unchecked context only the low 32 bits of the product are kept: 65536 * 65536
			// gives 0.
			return new Long( left.Value * right.Value );
		}

		/// <summary>
		/// Divides two longs.
		/// </summary>
		/// <param name="left">
		/// The first long that should be applied to the division operator.
		/// </param>
		/// <param name="right">
		/// The second long that should be applied to the division operator.
		/// </param>
		/// <returns> The quotient of the two longs. </returns>
		public static Long operator /( Long left, Long right )
		{
			// Integer division truncates toward zero: 7 / 2 is 3 and -7 / 2 is -3. A zero right
			// operand throws DivideByZeroException, and MinValue / -1 throws OverflowException.
			return new Long( left.Value / right.Value );
		}

		/// <summary>
		/// Divides two longs and returns the remainer.
		/// </summary>
		/// <param name="left">
		/// The first long that should be applied to the modulo operator.
		/// </param>
		/// <param name="right">
		/// The second long that should be applied to the modulo operator.
		/// </param>
		/// <returns> The remainder of the division of the two longs. </returns>
		public static Long operator %( Long left, Long right )
		{
			// The remainder takes the sign of the left operand: -7 % 3 is -1 and 7 % -3 is 1. A
			// zero right operand throws DivideByZeroException.
			return new Long( left.Value % right.Value );
		}

		/// <summary>
		/// Applies the AND operator (&amp;) to two longs.
		/// </summary>
		/// <param name="left">
		/// The first long that should be applied to the AND operator.
		/// </param>
		/// <param name="right">
		/// The second long that should be applied to the AND operator.
		/// </param>
		/// <returns>The bitwise AND of the two longs.</returns>
		public static Long operator &( Long left, Long right )
		{
			return new Long( left.Value & right.Value );
		}

		/// <summary>
		/// Applies the OR operator (|) to two longs.
		/// </summary>
		/// <param name="left">
		/// The first long that should be applied to the OR operator.
		/// </param>
		/// <param name="right">
		/// The second long that should be applied to the OR operator.
		/// </param>
		/// <returns>The bitwise OR of the two longs.</returns>
		public static Long operator |( Long left, Long right )
		{
			return new Long( left.Value | right.Value );
		}

		/// <summary>
		/// Applies the XOR operator (^) to two longs.
		/// </summary>
		/// <param name="left">
		/// The first long that should be applied to the XOR operator.
		/// </param>
		/// <param name="right">
		/// The second long that should be applied to the XOR operator.
		/// </param>
		/// <returns>The bitwise XOR of the two longs.</returns>
		public static Long operator ^( Long left, Long right )
		{
			return new Long( left.Value ^ right.Value );
		}

		/// <summary>
		/// Applies the right shift operator (&gt;) to a long.
		/// </summary>
		/// <param name="left"> The long the operator should be applied to. </param>
		/// <param name="right">
		/// The amount of bits the value should be shifted to the right.
		/// </param>
		/// <returns>The long shifted to the right the specified amount.</returns>
		public static Long operator >>( Long left, int right )
		{
			// This is an arithmetic shift, so the sign bit is copied in: -8 >> 1 is -4. Only the
			// low 5 bits of right are used, so a shift by 33 acts like a shift by 1.
			return new Long( left.Value >> right );
		}

		/// <summary>
		/// Applies the left shift operator (&lt;) to a long.
		/// </summary>
		/// <param name="left"> The long the operator should be applied to. </param>
		/// <param name="right">
		/// The amount of bits the value should be shifted to the left.
		/// </param>
		/// <returns>The long shifted to the left the specified amount.</returns>
		public static Long operator <<( Long left, int right )
		{
			// Bits shifted past bit 31 are lost and the sign can change: 1 << 31 is MinValue. The
			// shift count is masked to its low 5 bits, so 1 << 32 is 1.
			return new Long( left.Value << right );
		}

		/// <summary>
		/// Compares two longs for equality.
		/// </summary>
		/// <param name="left">The first long that should be compared for equality.</param>
		/// <param name="right">
		/// The second long that should be compared for equality.
		/// </param>
		/// <returns>Whether the two longs are equal.</returns>
		public static bool operator ==( Long left, Long right )
		{
			// This must stay in step with Equals(Long) and GetHashCode; all three look only at
			// Value.
			return left.Value == right.Value;
		}

		/// <summary>
		/// Compares two longs for inequality.
		/// </summary>
		/// <param name="left">
		/// The first long that should be compared for inequality.
		/// </param>
		/// <param name="right">
		/// The second long that should be compared for inequality.
		/// </param>
		/// <returns> Whether the two longs are not equal. </returns>
		public static bool operator !=( Long left, Long right )
		{
			return left.Value != right.Value;
		}

		/// <summary>
		/// Determines whether a long is less than another long.
		/// </summary>
		/// <param name="left">The first long that should be compared.</param>
		/// <param name="right">The second long that should be compared.</param>
		/// <returns> Whether a is less than b. </returns>
		public static bool operator <( Long left, Long right )
		{
			return left.Value < right.Value;
		}

		/// <summary>
		/// Determines whether a long is greater than another long.
		/// </summary>
		/// <param name="left">The first long that should be compared.</param>
		/// <param name="right">The second long that should be compared.</param>
		/// <returns> Whether a is greater than b. </returns>
		public static bool operator >( Long left, Long right )
		{
			return left.Value > right.Value;
		}

		/// <summary>
		/// Determines whether a long is less than or equal to another long.
		/// </summary>
		/// <param name="left">The first long that should be compared.</param>
		/// <param name="right">The second long that should be compared.</param>
		/// <returns> Whether a is less than or equal to b. </returns>
		public static bool operator <=( Long left, Long right )
		{
			return left.Value <= right.Value;
		}

		/// <summary>
		/// Determines whether a long is greater than or equal to another long.
		/// </summary>
		/// <param name="left">The first long that should be compared.</param>
		/// <param name="right">The second long that should be compared.</param>
		/// <returns> Whether a is greater than or equal to b. </returns>
		public static bool operator >=( Long left, Long right )
		{
			return left.Value >= right.Value;
		}

		/// <summary>
		/// Compares a long for equality with an integer.
		/// </summary>
		/// <param name="left">The long that should be compared for equality.</param>
		/// <param name="right">The integer that should be compared for equality.</param>
		/// <returns>Whether the long and integer are equal.</returns>
		public static bool operator ==( Long left, int right )
		{
			return left.Value == right;
		}

		/// <summary>
		/// Compares a long for inequality with an integer.
		/// </summary>
		/// <param name="left">The long that should be compared for inequality.</param>
		/// <param name="right">The integer that should be compared for inequality.</param>
		/// <returns> Whether the long and integer are not equal. </returns>
		public static bool operator !=( Long left, int right )
		{
			return left.Value != right;
		}

		/// <summary>
		/// Determines whether an long is less than an integer.
		/// </summary>
		/// <param name="left">The first long that should be compared.</param>
		/// <param name="right">The second integer that should be compared.</param>
		/// <returns> Whether left is less than right. </returns>
		public static bool operator <( Long left, int right )
		{
			return left.Value < right;
		}

		/// <summary>
		/// Determines whether an long is greater than an integer.
		/// </summary>
		/// <param name="left">The first long that should be compared.</param>
		/// <param name="right">The second integer that should be compared.</param>
		/// <returns> Whether left is greater than right. </returns>
		public static bool operator >( Long left, int right )
		{
			return left.Value > right;
		}

		/// <summary>
		/// Determines whether a long is less than or equal to an integer.
		/// </summary>
		/// <param name="left">The first long that should be compared.</param>
		/// <param name="right">The second integer that should be compared.</param>
		/// <returns> Whether left is less than or equal to right. </returns>
		public static bool operator <=( Long left, int right )
		{
			return left.Value <= right;
		}

		/// <summary>
		/// Determines whether an long is greater than or equal to an integer.
		/// </summary>
		/// <param name="left">The first long that should be compared.</param>
		/// <param name="right">The second integer that should be compared.</param>
		/// <returns> Whether left is greater than or equal to right. </returns>
		public static bool operator >=( Long left, int right )
		{
			return left.Value >= right;
		}

		/// <summary>
		/// Compares an integer for equality with a long.
		/// </summary>
		/// <param name="left">The integer that should be compared for equality.</param>
		/// <param name="right">The long that should be compared for equality.</param>
		/// <returns>Whether the integer and long are equal.</returns>
		public static bool operator ==( int left, Long right )
		{
			return left == right.Value;
		}

		/// <summary>
		/// Compares an integer for inequality with a long.
		/// </summary>
		/// <param name="left">The integer that should be compared for inequality.</param>
		/// <param name="right">The long that should be compared for inequality.</param>
		/// <returns> Whether the integer and long are not equal. </returns>
		public static bool operator !=( int left, Long right )
		{
			return left != right.Value;
		}

		/// <summary>
		/// Determines whether an integer is less than a long.
		/// </summary>
		/// <param name="left">The first integer that should be compared.</param>
		/// <param name="right">The second long that should be compared.</param>
		/// <returns> Whether left is less than right. </returns>
		public static bool operator <( int left, Long right )
		{
			return left < right.Value;
		}

		/// <summary>
		/// Determines whether an integer is greater than a long.
		/// </summary>
		/// <param name="left">The first integer that should be compared.</param>
		/// <param name="right">The second long that should be compared.</param>
		/// <returns> Whether left is greater than right. </returns>
		public static bool operator >( int left, Long right )
		{
			return left > right.Value;
		}

		/// <summary>
		/// Determines whether an integer is less than or equal to a long.
		/// </summary>
		/// <param name="left">The first integer that should be compared.</param>
		/// <param name="right">The second long that should be compared.</param>
		/// <returns> Whether left is less than or equal to right. </returns>
		public static bool operator <=( int left, Long right )
		{
			return left <= right.Value;
		}

		/// <summary>
		/// Determines whether an integer is greater than or equal to a long.
		/// </summary>
		/// <param name="left">The first integer that should be compared.</param>
		/// <param name="right">The second long that should be compared.</param>
		/// <returns> Whether left is greater than or equal to right. </returns>
		public static bool operator >=( int left, Long right )
		{
			return left >= right.Value;
		}

		#endregion

		#region Implementations of IDataTypeVisitable

		/// <summary>
		/// Accepts the specified visitor.
		/// </summary>
		/// <param name="visitor">The visitor.</param>
		public void Accept( IDataTypeVisitor visitor )
		{
			visitor.Visit( this );
		}

		#endregion

		#region Implementations of IConvertible

		/// <summary>
		/// Returns the System.TypeCode for this instance.
		/// </summary>
		TypeCode IConvertible.GetTypeCode( )
		{
			// Reports TypeCode.Int32, so System.Convert treats a Long like an int.
			return this.Value.GetTypeCode( );
		}

		/// <summary>
		/// Converts this instance to a Boolean.
		/// </summary>
		bool IConvertible.ToBoolean( IFormatProvider provider )
		{
			// Any non-zero value, negatives included, converts to true.
			return ( (IConvertible)this.Value ).ToBoolean( provider );
		}

		/// <summary>
		/// Converts this instance to a Byte.
		/// </summary>
		byte IConvertible.ToByte( IFormatProvider provider )
		{
			// Unlike the explicit Byte operator, this is range-checked and throws
			// OverflowException outside 0 to 255.
			return ( (IConvertible)this.Value ).ToByte( provider );
		}

		/// <summary>
		/// Converts this instance to a Char.
		/// </summary>
		char IConvertible.ToChar( IFormatProvider provider )
		{
			// Throws OverflowException outside 0 to 65535.
			return ( (IConvertible)this.Value ).ToChar( provider );
		}

		/// <summary>
		/// Converts this instance to a DateTime.
		/// </summary>
		DateTime IConvertible.ToDateTime( IFormatProvider provider )
		{
			// int does not support this conversion and throws InvalidCastException.
			return ( (IConvertible)this.Value ).ToDateTime( provider );
		}

		/// <summary>
		/// Converts this instance to a Decimal.
		/// </summary>
		decimal IConvertible.ToDecimal( IFormatProvider provider )
		{
			return ( (IConvertible)this.Value ).ToDecimal( provider );
		}

		/// <summary>
		/// Converts this instance to a Double.
		/// </summary>
		double IConvertible.ToDouble( IFormatProvider provider )
		{
			return ( (IConvertible)this.Value ).ToDouble( provider );
		}

		/// <summary>
		/// Converts this instance to a Int16.
		/// </summary>
		short IConvertible.ToInt16( IFormatProvider provider )
		{
			// Throws OverflowException outside the short range, whereas the explicit Int16
			// operator wraps.
			return ( (IConvertible)this.Value ).ToInt16( provider );
		}

		/// <summary>
		/// Converts this instance to a Int32.
		/// </summary>
		int IConvertible.ToInt32( IFormatProvider provider )
		{
			return ( (IConvertible)this.Value ).ToInt32( provider );
		}

		/// <summary>
		/// Converts this instance to a Int64.
		/// </summary>
		long IConvertible.ToInt64( IFormatProvider provider )
		{
			return ( (IConvertible)this.Value ).ToInt64( provider );
		}

		/// <summary>
		/// Converts this instance to a SByte.
		/// </summary>
		sbyte IConvertible.ToSByte( IFormatProvider provider )
		{
			// Throws OverflowException outside -128 to 127.
			return ( (IConvertible)this.Value ).ToSByte( provider );
		}

		/// <summary>
		/// Converts this instance to a Single.
		/// </summary>
		float IConvertible.ToSingle( IFormatProvider provider )
		{
			return ( (IConvertible)this.Value ).ToSingle( provider );
		}

		/// <summary>
		/// Converts this instance to a String.
		/// </summary>
		string IConvertible.ToString( IFormatProvider provider )
		{
			// The provider controls culture-specific parts such as the negative sign; ToString()
			// takes no provider.
			return this.Value.ToString( provider );
		}

		/// <summary>
		/// Converts this instance to a Object.
		/// </summary>
		object IConvertible.ToType( Type conversionType, IFormatProvider provider )
		{
			// Resolution is left to int, so a target type that int cannot convert to throws
			// InvalidCastException.
			return ( (IConvertible)this.Value ).ToType( conversionType, provider );
		}

		/// <summary>
		/// Converts this instance to a UInt16.
		/// </summary>
		ushort IConvertible.ToUInt16( IFormatProvider provider )
		{
			// Throws OverflowException for negatives or for values above 65535.
			return ( (IConvertible)this.Value ).ToUInt16( provider );
		}

		/// <summary>
		/// Converts this instance to a UInt32.
		/// </summary>
		uint IConvertible.ToUInt32( IFormatProvider provider )
		{
			// Throws OverflowException for negatives, whereas the explicit UInt32 operator
			// reinterprets the bits.
			return ( (IConvertible)this.Value ).ToUInt32( provider );
		}

		/// <summary>
		/// Converts this instance to a UInt64.
		/// </summary>
		ulong IConvertible.ToUInt64( IFormatProvider provider )
		{
			// Throws OverflowException for negatives.
			return ( (IConvertible)this.Value ).ToUInt64( provider );
		}

		/// <summary>
		/// Converts this instance to a Boolean.
		/// </summary>
		Boolean IConvertibleDataType.ToBoolean( )
		{
			// Any non-zero value, negatives included, maps to True.
			return this.Value == 0 ? Boolean.False : Boolean.True;
		}

		/// <summary>
		/// Converts this instance to a Double.
		/// </summary>
		Double IConvertibleDataType.ToDouble( )
		{
			return new Double( this.Value );
		}

		/// <summary>
		/// Converts this instance to a EnumMember.
		/// </summary>
		EnumMember IConvertibleDataType.ToEnumMember( )
		{
			// No upper check is needed because int.MaxValue fits a uint, so only negatives are
			// rejected.
			if( this.Value < 0 ) {
				throw new OverflowException( $"Value {this.Value} is too small for an enum member." );
			}
			return new EnumMember( (uint)this.Value );
		}

		/// <summary>
		/// Converts this instance to a Float.
		/// </summary>
		Float IConvertibleDataType.ToFloat( )
		{
			return new Float( this.Value );
		}

		/// <summary>
		/// Converts this instance to a Long.
		/// </summary>
		Long IConvertibleDataType.ToLong( )
		{
			return new Long( this.Value );
		}
		
		/// <summary>
		/// Converts this instance to an ObjectId.
		/// </summary>
		OId IConvertibleDataType.ToOId( )
		{
			// Object IDs take the ushort range 0 to 65535, so -1 or 65536 throws.
			if( this.Value < 0 || this.Value > UInt16.MaxValue ) {
				throw new OverflowException( $"Value {this.Value} is too small or too big for an object ID." );
			}
			return new OId( (ushort)this.Value );
		}

		/// <summary>
		/// Converts this instance to a Short.
		/// </summary>
		Short IConvertibleDataType.ToShort( )
		{
			// Accepts -32768 to 32767.
			if( this.Value < Int16.MinValue || this.Value > Int16.MaxValue ) {
				throw new OverflowException( $"Value {this.Value} is too small or too big for a short." );
			}
			return new Short( (short)this.Value );
		}

		/// <summary>
		/// Converts this instance to a UnsignedByte.
		/// </summary>
		UnsignedByte IConvertibleDataType.ToUnsignedByte( )
		{
			// Accepts 0 to 255, so 256 throws rather than wrapping to 0.
			if( this.Value < Byte.MinValue || this.Value > Byte.MaxValue ) {
				throw new OverflowException( $"Value {this.Value} is too small or too big for an unsigned byte." );
			}
			return new UnsignedByte( (byte)this.Value );
		}

		/// <summary>
		/// Converts this instance to a UnsignedLong.
		/// </summary>
		UnsignedLong IConvertibleDataType.ToUnsignedLong( )
		{
			// Both sides are promoted to long for this comparison, so any negative value throws.
			// No upper check is needed because int.MaxValue fits a uint.
			if( this.Value < UInt32.MinValue ) {
				throw new OverflowException( $"Value {this.Value} is too small for an unsigned long." );
			}
			return new UnsignedLong( (uint)this.Value );
		}

		/// <summary>
		/// Converts this instance to a UnsignedShort.
		/// </summary>
		UnsignedShort IConvertibleDataType.ToUnsignedShort( )
		{
			// Accepts 0 to 65535.
			if( this.Value < UInt16.MinValue || this.Value > UInt16.MaxValue ) {
				throw new OverflowException( $"Value {this.Value} is too small or too big for an unsigned short." );
			}
			return new UnsignedShort( (ushort)this.Value );
		}

		#endregion
	}
}
