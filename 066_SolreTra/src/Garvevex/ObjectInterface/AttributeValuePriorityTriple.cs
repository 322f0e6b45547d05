/*
 * Holds one attribute write, made of an attribute id, a value and an optional write priority, and
 * converts it to and from BACnet tagged data. Encoding and decoding both go through the shared
 * Encoder instance. The attribute is written as an application-tagged enumeration, the value under
 * context tag 2 and the priority under context tag 3. The priority is optional on the wire:
 * Priority.None is never written, and when no tag 3 follows, the decoder gives back Priority.None,
 * so such a triple survives a round trip unchanged. Instances cannot change after construction and
 * compare by all three fields.
 */
using System;
using SolreTra.Garvevex.BACnet;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.ObjectInterface
{
    /// <summary>
    /// For Decoding and Encoding a WriteAttribute ValuePriorityTriple
    /// </summary>
    public class AttributeValuePriorityTriple : IBACnetEncodable<AttributeValuePriorityTriple>, IEquatable<AttributeValuePriorityTriple>
    {
        private readonly ClassAttr attribute;
        private readonly BACnetValue value;
        private readonly Priority priority;
        /// <summary>
        /// Default instance with an unknown attribute, BACnetValue.None and, through the
        /// two-argument constructor, Priority.None.
        /// </summary>
        public AttributeValuePriorityTriple()
            : this(ClassAttr.PropertyUnknown, BACnetValue.None)
        {
        }

        public AttributeValuePriorityTriple(ClassAttr attr, BACnetValue attrValue, Priority writePriority)
        {
            // A missing value is rejected here so the encoder never has to write a null value; an
            // empty value must be passed as a BACnet value instead.
            if (attrValue == null)
            {
                throw new ArgumentNullException("attrValue", "Attribute value cannot be null (BACNetValue.Null is OK)");
            }
            attribute = attr;
            value = attrValue;
            priority = writePriority;
        }

        /// <summary>
        /// Leaves the priority at Priority.None, which the encoder leaves out of the output.
        /// </summary>
        public AttributeValuePriorityTriple(ClassAttr attr, BACnetValue attrValue)
            : this(attr, attrValue, Priority.None)
        {
        }

        public IBACnetEncoder<AttributeValuePriorityTriple> GetEncoder()
        {
            return Encoder.Instance;
        }

        public void Encode(BACnetWriter writer)
        {
            Encoder.Instance.Encode(this, writer);
        }

        public static AttributeValuePriorityTriple Decode(BACnetReader reader)
        {
            return Encoder.Instance.Decode(reader);
        }

        public ClassAttr Attribute
        {
            get { return attribute; }
        }
        public BACnetValue Value
        {
            get { return value; }
        }
        public Priority Priority
        {
            get { return priority; }
        }

        public bool Equals(AttributeValuePriorityTriple other)
        {
            if (other == null)
            {
                return false;
            }
            if (ReferenceEquals(this, other))
            {
                return true;
            }
            // All three fields must match, so a triple with Priority.None differs from one with an
            // explicit priority even when attribute and value agree.
            return Equals(other.priority, priority) && Equals(other.value, value) && Equals(other.attribute, attribute);
        }

        public override bool Equals(object obj)
        {
            if (obj == null)
            {
                return false;
            }
            if (ReferenceEquals(this, obj))
            {
                return true;
            }
            if (obj.GetType() != typeof(AttributeValuePriorityTriple))
            {
                return false;
            }
            return Equals((AttributeValuePriorityTriple)obj);
        }

        public override int GetHashCode()
        {
            unchecked
            {
                // Combines the field hashes by multiplying by 397 and XOR-ing; unchecked lets the
                // multiplication wrap instead of throwing under checked arithmetic.
                return (((attribute.GetHashCode() * 397) ^ (value == null ? 0 : value.GetHashCode())) * 397) ^ priority.GetHashCode();
            }
        }

        public sealed class Encoder : BACnetEncoder<AttributeValuePriorityTriple>
        {
            public static readonly AttributeValuePriorityTriple.Encoder Instance = new AttributeValuePriorityTriple.Encoder();

            public override void Encode(AttributeValuePriorityTriple data, BACnetWriter writer)
            {
                // The field order is fixed as attribute, value, then the optional priority, and
                // Decode reads them back in the same order.
                writer.WriteEnumAP(data.attribute);
                writer.WriteAnyCS(data.Value, AttributeValuePriorityTriple.Encoder.TagValue);
                if (data.priority != Priority.None)
                {
                    writer.WriteEnumCS(data.priority, AttributeValuePriorityTriple.Encoder.TagPriority);
                }
            }

            public override AttributeValuePriorityTriple Decode(BACnetReader reader)
            {
                Priority priority = Priority.None;

                var attr = (ushort)reader.ReadEnumAP();
                BACnetValue value = reader.ReadAnyCS(AttributeValuePriorityTriple.Encoder.TagValue);
                // Peeks without consuming, so that when the next item is not context tag 3 it
                // stays in the reader for whatever reads next.
                if (reader.PeekAtTagNumberCS() == AttributeValuePriorityTriple.Encoder.TagPriority)
                {
                    priority = (Priority)reader.ReadEnum16CS(AttributeValuePriorityTriple.Encoder.TagPriority);
                }
                return new AttributeValuePriorityTriple((ClassAttr)attr, value, priority);
            }

            private const int TagValue = 2;
            private const int TagPriority = 3;
        }
    }
}
