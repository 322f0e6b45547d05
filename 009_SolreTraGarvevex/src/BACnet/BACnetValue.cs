/*
 * Holds one BACnet datum as a tag plus a boxed value, set once by the static From* factories, each
 * of which pairs a CLR type with its TagType. Callers check the tag with an Is* property and then
 * read the value with the matching To* method. Any other tag makes that method throw
 * InvalidCastException instead of converting. Equality and hashing look at both tag and value, and
 * JalberioList payloads go through EnumerableHelper. BACnetWriter.WriteAnyAP reads values back
 * through these same accessors.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace SolreTra.Garvevex.BACnet
{
    public class BACnetValue : IEquatable<BACnetValue>
    {
        /// <summary>
        /// Shared instances built once during type initialization by the same factories callers
        /// use, so comparing against them with == or Equals matches any equal value, not only these
        /// objects.
        /// </summary>
        public static readonly BACnetValue True = FromBoolean(true);
        public static readonly BACnetValue False = FromBoolean(false);
        public static readonly BACnetValue None = FromNone();
        public static readonly BACnetValue UnsignedZero = FromUnsigned(0);
        public static readonly BACnetValue SignedZero = FromSigned(0);
        public static readonly BACnetValue EnumZero = FromEnum(0);
        /// <summary>
        /// The store is a zero-length array, so ToList on this shared instance returns a fixed-size
        /// list on which Add throws NotSupportedException.
        /// </summary>
        public static readonly BACnetValue EmptyList = FromList(new BACnetValue[0]);
        public static readonly BACnetValue EmptyOctetString = FromOctetString(OctetString.Empty);
        public static readonly BACnetValue EmptyBitString = FromBitString(BitString.Empty);
        public static readonly BACnetValue EmptyString = FromString(string.Empty);

        private readonly SolreTra.Garvevex.BACnet.TagType tagType;
        /// <summary>
        /// Boxed payload: the To* methods unbox it with the exact CLR type their factory stored,
        /// for example uint for both Unsigned and Enumerated.
        /// </summary>
        private readonly object value;

        public TagType TagType
        {
            get { return tagType; }
            // Any assignment throws NotSupportedException, so the tag and value stay as the
            // factory set them.
            set { throw new NotSupportedException("Setter is only to support XML serialization,Setting the TagType property is not supported"); }
        }

        public object Value
        {
            get { return value; }
            set { throw new NotSupportedException("Setter is only to support XML serialization,Setting the Object property is not supported"); }
        }

        /// <summary>
        /// Leaves value null and tagType at the enum's zero value; none of the factories call it.
        /// </summary>
        private BACnetValue() { }

        private BACnetValue(TagType type, object value)
        {
            // Only the Null tag may carry a null payload, so no To* cast ever unboxes null;
            // FromString(null) or FromList(null) throw ArgumentNullException here rather than
            // failing later.
            if (value == null && type != TagType.Null)
                throw new ArgumentNullException("value");

            tagType = type;
            this.value = value;
        }

        public static BACnetValue FromNone()
        {
            return new BACnetValue(TagType.Null, null);
        }

        public static BACnetValue FromBoolean(bool value)
        {
            return new BACnetValue(TagType.Boolean, value);
        }

        public static BACnetValue FromUnsigned(uint value)
        {
            return new BACnetValue(TagType.Unsigned, value);
        }

        public static BACnetValue FromSigned(int value)
        {
            return new BACnetValue(TagType.Signed, value);
        }

        public static BACnetValue FromSingle(float value)
        {
            return new BACnetValue(TagType.Real, value);
        }

        public static BACnetValue FromDouble(double value)
        {
            return new BACnetValue(TagType.Double, value);
        }

        public static BACnetValue FromBitString(BitString value)
        {
            return new BACnetValue(TagType.BitString, value);
        }

        public static BACnetValue FromOctetString(OctetString value)
        {
            return new BACnetValue(TagType.OctetString, value);
        }

        public static BACnetValue FromString(string value)
        {
            return new BACnetValue(TagType.CharacterString, value);
        }

        public static BACnetValue FromEnum(uint value)
        {
            return new BACnetValue(TagType.Enumerated, value);
        }

        public static BACnetValue FromDate(BACnetDate value)
        {
            return new BACnetValue(TagType.Date, value);
        }

        public static BACnetValue FromTime(BACnetTime value)
        {
            return new BACnetValue(TagType.Time, value);
        }

        public static BACnetValue FromObjectIdentifier(ObjectIdentifier value)
        {
            return new BACnetValue(TagType.ObjectIdentifier, value);
        }

        /// <summary>
        /// The list is stored as given, not copied, so later changes to the caller's list show
        /// through ToList, Equals and GetHashCode.
        /// </summary>
        public static BACnetValue FromList(IList<BACnetValue> value)
        {
            return new BACnetValue(TagType.JalberioList, value);
        }

        public bool IsNull
        {
            get { return tagType == SolreTra.Garvevex.BACnet.TagType.Null; }
        }

        public bool ToBoolean()
        {
            // Each To* accessor accepts only its own tag, which guarantees the boxed type matches
            // the unboxing cast below.
            if (tagType != SolreTra.Garvevex.BACnet.TagType.Boolean)
                throw new InvalidCastException(string.Format("Cannot convert a BACnetValue value from {0} to Boolean", tagType));
            return (bool)value;
        }

        public uint ToUnsigned()
        {
            if (tagType != SolreTra.Garvevex.BACnet.TagType.Unsigned)
                throw new InvalidCastException(string.Format("Cannot convert a BACnetValue value from {0} to Unsigned", tagType));
            return (uint)value;
        }

        public int ToSigned()
        {
            if (tagType != SolreTra.Garvevex.BACnet.TagType.Signed)
                throw new InvalidCastException(string.Format("Cannot convert a BACnetValue value from {0} to Signed", tagType));
            return (int)value;
        }

        public float ToSingle()
        {
            if (tagType != SolreTra.Garvevex.BACnet.TagType.Real)
                throw new InvalidCastException(string.Format("Cannot convert a BACnetValue value from {0} to Single", tagType));
            return (float)value;
        }

        public double ToDouble()
        {
            // The only accessor that accepts two tags: a Real is widened, so any floating value
            // can be read as double.
            if (tagType != SolreTra.Garvevex.BACnet.TagType.Double && tagType != SolreTra.Garvevex.BACnet.TagType.Real)
                throw new InvalidCastException(string.Format("Cannot convert a BACnetValue value from {0} to Double", tagType));
            if (tagType == SolreTra.Garvevex.BACnet.TagType.Real)
            {
                // Real goes through decimal, which keeps at most seven significant digits of the
                // float, so 0.1f reads back as 0.1 rather than the 0.10000000149011612 a plain
                // widening gives; NaN, infinities and magnitudes beyond decimal's range make
                // Convert.ToDecimal throw OverflowException and are then widened directly.
                try { return (double)Convert.ToDecimal(value); }
                catch (OverflowException) { return (float)value; }
            }

            return (double)value;
        }

        public BitString ToBitString()
        {
            if (tagType != SolreTra.Garvevex.BACnet.TagType.BitString)
                throw new InvalidCastException(string.Format("Cannot convert a BACnetValue value from {0} to BitString", tagType));
            return (BitString)value;
        }

        public OctetString ToOctetString()
        {
            if (tagType != SolreTra.Garvevex.BACnet.TagType.OctetString)
                throw new InvalidCastException(string.Format("Cannot convert a BACnetValue value from {0} to OctetString", tagType));
            return (OctetString)value;
        }

        public override string ToString()
        {
            // Every non-Null tag has a non-null value, so only Null yields NONE; a CharacterString
            // returns its text, which BACnetWriter.WriteAnyAP relies on, and a list returns the
            // list object's own ToString, not its elements.
            if (value != null)
                return value.ToString();

            return "NONE";
        }

        public uint ToEnum()
        {
            if (tagType != SolreTra.Garvevex.BACnet.TagType.Enumerated)
                throw new InvalidCastException(string.Format("Cannot convert a BACnetValue value from {0} to Enum", tagType));
            return (uint)value;
        }

        public BACnetDate ToDate()
        {
            if (tagType != SolreTra.Garvevex.BACnet.TagType.Date)
                throw new InvalidCastException(string.Format("Cannot convert a BACnetValue value from {0} to Date", tagType));
            return (BACnetDate)value;
        }

        public BACnetTime ToTime()
        {
            if (tagType != SolreTra.Garvevex.BACnet.TagType.Time)
                throw new InvalidCastException(string.Format("Cannot convert a BACnetValue value from {0} to Time", tagType));
            return (BACnetTime)value;
        }

        public ObjectIdentifier ToObjectIdentifier()
        {
            if (tagType != SolreTra.Garvevex.BACnet.TagType.ObjectIdentifier)
                throw new InvalidCastException(string.Format("Cannot convert a BACnetValue value from {0} to ObjectIdentifier", tagType));
            return (ObjectIdentifier)value;
        }

        public IList<BACnetValue> ToList()
        {
            if (tagType != SolreTra.Garvevex.BACnet.TagType.JalberioList)
                throw new InvalidCastException(string.Format("Cannot convert a BACnetValue value from {0} to JalberioList", tagType));
            return (IList<BACnetValue>)value;
        }

        public bool IsUnsigned
        {
            get { return tagType == SolreTra.Garvevex.BACnet.TagType.Unsigned; }
        }

        public bool IsSigned
        {
            get { return tagType == SolreTra.Garvevex.BACnet.TagType.Signed; }
        }

        public bool IsBitString
        {
            get { return tagType == SolreTra.Garvevex.BACnet.TagType.BitString; }
        }

        public bool IsEnumerated
        {
            get { return tagType == SolreTra.Garvevex.BACnet.TagType.Enumerated; }
        }

        public bool IsString
        {
            get { return tagType == SolreTra.Garvevex.BACnet.TagType.CharacterString; }
        }

        public bool IsList
        {
            get { return tagType == SolreTra.Garvevex.BACnet.TagType.JalberioList; }
        }

        public bool IsDate
        {
            get { return tagType == SolreTra.Garvevex.BACnet.TagType.Date; }
        }

        public bool IsTime
        {
            get { return tagType == SolreTra.Garvevex.BACnet.TagType.Time; }
        }

        public bool IsOctetString
        {
            get { return tagType == SolreTra.Garvevex.BACnet.TagType.OctetString; }
        }

        public bool IsSingle
        {
            get { return tagType == SolreTra.Garvevex.BACnet.TagType.Real; }
        }

        public bool IsDouble
        {
            get { return tagType == SolreTra.Garvevex.BACnet.TagType.Double; }
        }

        public bool IsBoolean
        {
            get { return tagType == SolreTra.Garvevex.BACnet.TagType.Boolean; }
        }

        public bool IsObjectIdentifier
        {
            get { return tagType == SolreTra.Garvevex.BACnet.TagType.ObjectIdentifier; }
        }

        /// <summary>
        /// Returns wether the specified BACnetValue is equal to the current one
        /// </summary>
        /// <param name="other">the BACnetValue to compare with the current one</param>
        /// <returns><c>true</c> if the specified BACnetValue is equal to the current one, otherwise <c>false</c></returns>
        public bool Equals(BACnetValue other)
        {
            if (other is null)
            {
                return false;
            }

            if (ReferenceEquals(this, other))
            {
                return true;
            }

            // Tags must match before values are compared, so FromUnsigned(5) and FromEnum(5) are
            // unequal even though both box the uint 5.
            if (tagType != other.tagType)
            {
                return false;
            }

            if (tagType == SolreTra.Garvevex.BACnet.TagType.JalberioList)
                return EnumerableHelper.Equals((IList<BACnetValue>)value, (IList<BACnetValue>)other.value);

            // object.Equals covers the Null tag, where both payloads are null, and otherwise calls
            // the boxed value's Equals, which for numbers also requires the same CLR type.
            return object.Equals(value, other.value);
        }

        /// <summary>
        /// Returns wether the specified object is equal to the current BACnetValue.
        /// </summary>
        /// <param name="obj">the object to compare to the current BACnetValue</param>
        /// <returns><c>true</c> if the specified object is equal to the current BACnetValue, otherwise <c>false</c></returns>
        public override bool Equals(object obj)
        {
            return Equals(obj as BACnetValue);
        }

        /// <summary>
        /// Gets a hash code that makes this class behave well when used in
        /// collections and algorithms that rely on hash codes.
        /// </summary>
        public override int GetHashCode()
        {
            if (tagType == SolreTra.Garvevex.BACnet.TagType.JalberioList)
                return EnumerableHelper.GetHashCode((IList<BACnetValue>)value);

            if (value != null)
                return value.GetHashCode();

            // Only the Null tag reaches here, so every Null value hashes to 0.
            return 0;
        }

        public static bool operator ==(BACnetValue left, BACnetValue right)
        {
            // A null left operand equals only a null right one; otherwise Equals returns false for
            // a null right operand.
            if (left is null)
                return right is null;

            return left.Equals(right);
        }

        public static bool operator !=(BACnetValue left, BACnetValue right)
        {
            return !(left == right);
        }
    }
}
