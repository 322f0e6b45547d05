/*
 * Holds an enumeration member number with an optional set id, and compares, hashes and prints
 * using both parts. The IConvertible members forward to the member's uint, and the
 * IConvertibleDataType members turn it into other Garvevex numeric values. Every conversion reads
 * only the member number, so each one drops the set, except ToEnumMember, which returns the value
 * unchanged.
 */
using System;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.DataTypes
{
    /// <summary>
    /// Represents a member of an enumeration set; the set is optional.
    /// </summary>
    public struct EnumMember : IEquatableDataTypeValue<EnumMember>, IConvertibleDataType
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="EnumMember"/> struct without a set.
        /// </summary>
        public EnumMember(uint member) : this(null, member) { }

        /// <summary>
        /// Initializes a new instance of the <see cref="EnumMember"/> struct.
        /// </summary>
        public EnumMember(EnumSetId? set, uint member)
        {
            // A null set means the member is tied to no set; default(EnumMember) has no set and
            // member 0.
            Set = set;
            Member = member;
        }

        /// <summary>
        /// Gets the enumeration set, if known.
        /// </summary>
        public EnumSetId? Set { get; }

        /// <summary>
        /// Gets the member number.
        /// </summary>
        public uint Member { get; }

        /// <inheritdoc />
        public DataType Type => DataType.EnumMember;

        /// <inheritdoc />
        public override string ToString() => Set.HasValue ? Set.Value.AsString() + ":" + Member.AsString() : Member.AsString();

        /// <inheritdoc />
        public override int GetHashCode() => (Set.GetHashCode() * -1521134295) + Member.GetHashCode();

        /// <inheritdoc />
        public override bool Equals(object obj) => obj is EnumMember other && Equals(other);

        /// <inheritdoc />
        public bool Equals(EnumMember other) => Set == other.Set && Member == other.Member;

        /// <summary>
        /// Both parts must match, so member 3 without a set is not equal to member 3 in set 25.
        /// </summary>
        public static bool operator ==(EnumMember left, EnumMember right) => left.Equals(right);

        public static bool operator !=(EnumMember left, EnumMember right) => !left.Equals(right);

        /// <inheritdoc />
        public void Accept(IDataTypeVisitor visitor) => visitor.Visit(this);

        #region IConvertible

        /// <summary>
        /// GetTypeCode reports TypeCode.UInt32 and every conversion follows uint's rules: ToByte of
        /// member 300 throws OverflowException, and ToDateTime throws InvalidCastException for
        /// every member.
        /// </summary>
        TypeCode IConvertible.GetTypeCode() => ((IConvertible)Member).GetTypeCode();
        bool IConvertible.ToBoolean(IFormatProvider provider) => ((IConvertible)Member).ToBoolean(provider);
        byte IConvertible.ToByte(IFormatProvider provider) => ((IConvertible)Member).ToByte(provider);
        char IConvertible.ToChar(IFormatProvider provider) => ((IConvertible)Member).ToChar(provider);
        DateTime IConvertible.ToDateTime(IFormatProvider provider) => ((IConvertible)Member).ToDateTime(provider);
        decimal IConvertible.ToDecimal(IFormatProvider provider) => ((IConvertible)Member).ToDecimal(provider);
        double IConvertible.ToDouble(IFormatProvider provider) => ((IConvertible)Member).ToDouble(provider);
        short IConvertible.ToInt16(IFormatProvider provider) => ((IConvertible)Member).ToInt16(provider);
        int IConvertible.ToInt32(IFormatProvider provider) => ((IConvertible)Member).ToInt32(provider);
        long IConvertible.ToInt64(IFormatProvider provider) => ((IConvertible)Member).ToInt64(provider);
        sbyte IConvertible.ToSByte(IFormatProvider provider) => ((IConvertible)Member).ToSByte(provider);
        float IConvertible.ToSingle(IFormatProvider provider) => ((IConvertible)Member).ToSingle(provider);
        string IConvertible.ToString(IFormatProvider provider) => ((IConvertible)Member).ToString(provider);
        object IConvertible.ToType(Type conversionType, IFormatProvider provider) => ((IConvertible)Member).ToType(conversionType, provider);
        ushort IConvertible.ToUInt16(IFormatProvider provider) => ((IConvertible)Member).ToUInt16(provider);
        uint IConvertible.ToUInt32(IFormatProvider provider) => ((IConvertible)Member).ToUInt32(provider);
        ulong IConvertible.ToUInt64(IFormatProvider provider) => ((IConvertible)Member).ToUInt64(provider);

        #endregion

        #region IConvertibleDataType

        /// <summary>
        /// Member 0 gives False and every other member gives True.
        /// </summary>
        Boolean IConvertibleDataType.ToBoolean() => Member == 0 ? Boolean.False : Boolean.True;
        /// <summary>
        /// Every uint fits a double exactly, so this never throws or rounds.
        /// </summary>
        Double IConvertibleDataType.ToDouble() => new Double(Member);
        EnumMember IConvertibleDataType.ToEnumMember() => this;
        /// <summary>
        /// The implicit uint to float conversion rounds above 16777216, so member 16777217 becomes
        /// 16777216.
        /// </summary>
        Float IConvertibleDataType.ToFloat() => new Float(Member);
        /// <summary>
        /// Members above 2147483647 throw OverflowException here; the same happens above 65535 for
        /// ToOId, above 32767 for ToShort and above 255 for ToUnsignedByte.
        /// </summary>
        Long IConvertibleDataType.ToLong() => new Long(checked((int)Member));
        OId IConvertibleDataType.ToOId() => new OId(checked((ushort)Member));
        Short IConvertibleDataType.ToShort() => new Short(checked((short)Member));
        UnsignedByte IConvertibleDataType.ToUnsignedByte() => new UnsignedByte(checked((byte)Member));
        /// <summary>
        /// Takes the member number as it is, so this conversion never throws.
        /// </summary>
        UnsignedLong IConvertibleDataType.ToUnsignedLong() => new UnsignedLong(Member);
        UnsignedShort IConvertibleDataType.ToUnsignedShort() => new UnsignedShort(checked((ushort)Member));

        #endregion
    }
}
