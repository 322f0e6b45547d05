/*
 * Display data for string attributes, adding a maximum length to the common DisplayData fields.
 * Constructors chain to the five-argument one, which defaults the length to 0xFFFF and the extra
 * value to UnknownExtra. It always passes DataType.String with unknown bounds. ToBACnetValue
 * writes the length into union slot DD1 as an unsigned value. Equality and hashing combine the
 * base with the length.
 */
using System;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.Item
{
    /// <summary>
    /// This class represents the display data structure for String data types
    /// </summary>
    [CLSCompliant(false)]
    public class StringDisplayData : DisplayData
    {
        private const DataType MyDataType = DataType.String;

        /// <summary>
        /// Same value DisplayDataUnion.MaximumLength returns when its slot does not hold an
        /// unsigned value.
        /// </summary>
        public const ushort DefaultMaxLength = 0xFFFF;

        private readonly ushort maximumLength;

        public StringDisplayData(BitString attributeProps, string label, AttributeCategory category)
            : this(attributeProps, label, category, DefaultMaxLength)
        { }

        public StringDisplayData(BitString attributeProps, string label, AttributeCategory category, ushort maximumLength)
            : this(attributeProps, label, category, maximumLength, UnknownExtra)
        { }
        public StringDisplayData(BitString attributeProps, string label, AttributeCategory category, ushort maximumLength, 
            BACnetValue extra)
            : base(attributeProps, label, category, MyDataType, UnknownMinimum, UnknownMaximum, extra)
        {
            this.maximumLength = maximumLength;
        }

        public ushort MaximumLength { get { return maximumLength; } }

        public override bool IsStringDisplayData
        { get { return true; } }

        public override StringDisplayData ToStringDisplayData()
        {
            return this;
        }

        public override BACnetValue ToBACnetValue()
        {
            var union = new DisplayDataUnion();
            this.ToBACnetValue(union);
            union.MaximumLength = maximumLength;
            return union.ToBACnetValue();
        }

        public bool Equals(StringDisplayData other)
        {
            if (other == null) return false;
            if (!base.Equals(other)) return false;
            if (!object.Equals(this.maximumLength, other.maximumLength)) return false;
            return true;
        }

        public override bool Equals(object obj)
        {
            if (obj == null) return false;
            if (ReferenceEquals(this, obj)) return true;
            return Equals(obj as StringDisplayData);
        }

        public override int GetHashCode()
        {
            // Starts from 19 and folds in each part after multiplying by 7. With a base hash of 0
            // and a length of 10: 19 becomes 7*19+0 = 133, then 7*133+10 = 941. Overflow wraps in
            // the default unchecked context.
            int hashCode = 19;
            hashCode = (7 * hashCode) + base.GetHashCode();
            hashCode = (7 * hashCode) + maximumLength.GetHashCode();
            return hashCode;
        }
    }
}
