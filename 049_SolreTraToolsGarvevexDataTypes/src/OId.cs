/*
 * Wraps a 16-bit unsigned object identifier so it can be passed around as a typed data value.
 * Equality, ordering and hashing all defer to the wrapped ushort, and the value hands itself to a
 * visitor through Accept. Two conversion routes sit side by side. The standard IConvertible
 * members forward to the boxed ushort, so they inherit the framework's own range checks. The
 * IConvertibleDataType members build the library's other value types and throw OverflowException
 * themselves where the target is narrower. Instances share no state, and no order of calls is
 * needed.
 */
using System;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.DataTypes
{
    /// <summary>
    /// Represents an object ID value, which is a 16-bit unsigned integer representing the identifier of an object.
    /// </summary>
    public struct OId : IPrimitiveDataTypeValue<OId, ushort>, IConvertibleDataType
    {
        /// <summary>
        /// Gets the minimum valid value for an <see cref="OId"/>.
        /// </summary>
        public static readonly OId MinValue = new OId(UInt16.MinValue);

        /// <summary>
        /// Gets the maximum valid value for an <see cref="OId"/>.
        /// </summary>
        public static readonly OId MaxValue = new OId(UInt16.MaxValue);

        /// <summary>
        /// Initializes a new instance of the <see cref="OId"/> struct.
        /// </summary>
        public OId(ushort value)
        {
            // Every ushort is accepted, so MinValue (0) and MaxValue (65535) bound all instances
            // and no validation is needed.
            this.Value = value;
        }

        /// <summary>
        /// Gets the primitive value.<para/>
        /// This is an unsigned short in the range 0 to <see cref="ushort.MaxValue"/>.
        /// </summary>
        public ushort Value { get; }

        /// <inheritdoc />
        public DataType Type => DataType.ObjectId;

        /// <inheritdoc />
        public bool Equals(OId other)
        {
            // Equality is purely numeric on the wrapped value, so two identifiers built from the
            // same number are interchangeable.
            return this.Value == other.Value;
        }

        /// <inheritdoc />
        public bool Equals(ushort other)
        {
            return this.Value == other;
        }

        /// <inheritdoc />
        public int CompareTo(OId other)
        {
            // Ordering is numeric, so an identifier of 3 sorts before one of 10; the sign of the
            // result is whatever ushort.CompareTo returns.
            return this.Value.CompareTo(other.Value);
        }

        /// <inheritdoc />
        public int CompareTo(ushort other)
        {
            return this.Value.CompareTo(other);
        }

        /// <inheritdoc />
        public static bool operator ==(OId left, OId right)
        {
            return left.Value == right.Value;
        }

        /// <inheritdoc />
        public static bool operator ==(OId left, ushort right)
        {
            // The mixed operators let code compare an identifier with a raw ushort variable
            // without wrapping it first.
            return left.Value == right;
        }

        /// <inheritdoc />
        public static bool operator ==(ushort left, OId right)
        {
            return left == right.Value;
        }

        /// <inheritdoc />
        public static bool operator !=(OId left, OId right)
        {
            // Each inequality is the negation of the matching equality operator, so the two pairs
            // cannot disagree.
            return !(left == right);
        }

        /// <inheritdoc />
        public static bool operator !=(OId left, ushort right)
        {
            return !(left == right);
        }

        /// <inheritdoc />
        public static bool operator !=(ushort left, OId right)
        {
            return !(left == right);
        }

        /// <inheritdoc />
        public override int GetHashCode()
        {
            // Hashing uses the ushort's own hash, the same one a boxed raw ushort of equal number
            // produces, which fits Equals(object) treating such a ushort as equal.
            return this.Value.GetHashCode();
        }

        /// <inheritdoc />
        public override string ToString()
        {
            return this.Value.AsString();
        }

        /// <inheritdoc />
        public override bool Equals(object obj)
        {
            // Only a boxed ushort or OId can match: Equals((object)5) is false because the literal
            // 5 boxes as int, not ushort.
            if (obj is ushort uShortValue)
            {
                return this.Value == uShortValue;
            }
            if (obj is OId valueId)
            {
                return this.Value == valueId.Value;
            }
            return false;
        }

        /// <inheritdoc />
        public void Accept(IDataTypeVisitor visitor)
        {
            // Passes this value to the visitor as a single leaf; there is nothing nested to walk.
            visitor.Visit(this);
        }

        #region Explicit Implementation

        /// <summary>
        /// Reports UInt16, so framework conversions such as Convert.ChangeType treat this value as
        /// its underlying ushort.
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
            // Forwarded conversions keep the framework's checks for ushort, e.g. an identifier of
            // 300 converted to byte throws OverflowException.
            return ((IConvertible)this.Value).ToByte(provider);
        }

        char IConvertible.ToChar(IFormatProvider provider)
        {
            return ((IConvertible)this.Value).ToChar(provider);
        }

        DateTime IConvertible.ToDateTime(IFormatProvider provider)
        {
            // A ushort has no date meaning, so the framework throws InvalidCastException here.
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
            // Formats through the ushort with the given provider, unlike the parameterless
            // ToString above.
            return this.Value.ToString(provider);
        }

        object IConvertible.ToType(Type conversionType, IFormatProvider provider)
        {
            return ((IConvertible)this.Value).ToType(conversionType, provider);
        }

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
            // Zero maps to False and any other identifier, e.g. 1 or 65535, maps to True.
            return this.Value == 0 ? Boolean.False : Boolean.True;
        }

        Double IConvertibleDataType.ToDouble()
        {
            return new Double(this.Value);
        }

        EnumMember IConvertibleDataType.ToEnumMember()
        {
            // Widening to uint keeps every identifier exact, so no range check is needed.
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
            // The value already has the target type, so this copy is returned unchanged.
            return this;
        }

        Short IConvertibleDataType.ToShort()
        {
            // Only values up to 32767 fit a signed short; 32768 and above, e.g. 40000, throw
            // rather than turning into a negative number.
            if(this.Value > Int16.MaxValue)
            {
                throw new OverflowException("Value " + this.Value + " is too big for a short.");
            }
            return new Short((short)this.Value);
        }

        UnsignedByte IConvertibleDataType.ToUnsignedByte()
        {
            // Values above 255 throw, e.g. 256; 0 through 255 convert exactly.
            if (this.Value < Byte.MinValue || this.Value > Byte.MaxValue)
            {
                throw new OverflowException("Value " + this.Value + " is too small or too big for an unsigned byte.");
            }
            return new UnsignedByte((byte)this.Value);
        }

        UnsignedLong IConvertibleDataType.ToUnsignedLong()
        {
            // Any ushort fits the wider unsigned targets, so these two conversions need no check.
            return new UnsignedLong(this.Value);
        }

        UnsignedShort IConvertibleDataType.ToUnsignedShort()
        {
            return new UnsignedShort(this.Value);
        }

        #endregion
    }
}
