using System;
using SolreTra.Garvevex.BACnet;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.Navigation
{
    /// <summary>
    /// Describes a pair of <see cref="ClassAttr"/> and an attribute's value.
    /// </summary>
    public class AttributeIdValuePair: IEquatable<AttributeIdValuePair>, IBACnetEncodable<AttributeIdValuePair>
    {
        /// <summary>
        /// Context tag that wraps the value, so a value of any BACnet type can be read back without
        /// knowing the type in advance.
        /// </summary>
        private const byte TagAttributeValue = 4;

        private readonly BACnetValue value;
        private readonly ClassAttr attributeId;

        /// <summary>
        /// Initializes a new instance of the <see cref="AttributeIdValuePair"/> class.
        /// </summary>
        /// <param name="attrId">The attribute id.</param>
        /// <param name="value">The attribute value. Cannot be <c>null</c>.</param>
        /// <exception cref="ArgumentNullException">Thrown when <paramref name="value"/> is <c>null</c>.</exception>
        public AttributeIdValuePair(ClassAttr attrId, BACnetValue value)
        {
            // Only value is checked for null, since ClassAttr is a value type whose default can
            // still be passed.
            if (value == null)
            {
                throw new ArgumentNullException(@"value");
            }

            attributeId = attrId;
            this.value = value;
        }

        /// <summary>
        /// Leaves value null and exists only for serializers.
        /// </summary>
        private AttributeIdValuePair() 
        {
        }

        /// <summary>
        /// Gets the <see cref="ClassAttr"/>.
        /// </summary>
        public ClassAttr AttributeId 
        {
            get { return attributeId; }
            // The setter always throws; it is present only so XML serialization sees a read/write
            // property.
            set { throw new NotSupportedException("Setter is only to support XML serialization,"+ "Setting the ClassAttr property is not supported"); }
        }

        /// <summary>
        /// Gets the <see cref="ClassAttr"/> value.
        /// </summary>
        public BACnetValue Value 
        {
            get { return value; }
            set { throw new NotSupportedException("Setter is only to support XML serialization,"+ "Setting the BACnetValue property is not supported"); }
        }

        /// <inheritdoc cref="object.ToString"/>
        public override string ToString()
        {
            return string.Format("AttributeId: {0}, Value: {1}", AttributeId, Value);
        }

        /// <summary>
        /// Check if the specified <see cref="AttributeIdValuePair"/> is equal to the current object
        /// </summary>
        /// <param name="obj">the <see cref="AttributeIdValuePair"/> to compare to</param>
        /// <returns><c>true</c> if the specified <see cref="AttributeIdValuePair"/> is equal to the current object; otherwise, <c>false</c></returns>
        public bool Equals(AttributeIdValuePair obj)
        {
            if (obj == null)
            {
                return false;
            }

            if (ReferenceEquals(this, obj))
            {
                return true;
            }

            // Uses static object.Equals, so two null values compare equal; the ClassAttr is boxed
            // for the comparison.
            return Equals(obj.AttributeId, AttributeId) && Equals(obj.Value, Value);
        }

        /// <inheritdoc cref="object.Equals(object)"/>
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
            // Requires an exact type match, so a subclass instance never equals a base instance,
            // even with the same data.
            if (obj.GetType() != typeof(AttributeIdValuePair))
            {
                return false;
            }
            return Equals((AttributeIdValuePair)obj);
        }

        /// <inheritdoc cref="object.GetHashCode"/>
        public override int GetHashCode()
        {
            unchecked
            {
                return (attributeId.GetHashCode() * 397) ^ (value != null ? value.GetHashCode() : 0);
            }
        }

        /// <inheritdoc cref="IBACnetEncodable{T}.Encode(BACnetWriter)"/>
        public void Encode(BACnetWriter writer)
        {
           // The id is written as an application-tagged enum before the tagged value; Decode reads
           // the same order.
           writer.WriteEnumAP(AttributeId);
           writer.WriteAnyCS(Value, TagAttributeValue);
        }

        /// <summary>
        /// Decodes <see cref="AttributeIdValuePair"/> from the specified <paramref name="reader"/>.
        /// </summary>
        /// <param name="reader">the reader to decode from. Cannot be <c>null</c></param>
        /// <returns>decoded <see cref="AttributeIdValuePair"/></returns>
        /// <exception cref="ArgumentNullException">Thrown when <paramref name="reader"/> is <c>null</c>.</exception>
        /// <exception cref="SerializationException">Thrown when failed to decode the message from <paramref name="reader"/>.</exception>
        public static AttributeIdValuePair Decode(BACnetReader reader)
        {
            // The id is read back as a 16-bit enum, so ids above the 16-bit range cannot
            // round-trip.
            var classAttr = reader.ReadEnum16AP();
            var value = reader.ReadAnyCS(TagAttributeValue);
            return new AttributeIdValuePair((ClassAttr) classAttr, value);
        }

        /// <inheritdoc cref="IBACnetEncodable{T}.Encode()"/>
        public byte[] Encode()
        {
            var w = new BACnetWriter();
            Encode(w);
            return w.ToArray();
        }

        /// <summary>
        /// Decodes <see cref="AttributeIdValuePair"/> from the specified <paramref name="payload"/>.
        /// </summary>
        /// <param name="payload">the payload to decode from. Cannot be <c>null</c></param>
        /// <returns>decoded <see cref="AttributeIdValuePair"/></returns>
        /// <exception cref="ArgumentNullException">Thrown when <paramref name="payload"/> is <c>null</c>.</exception>
        /// <exception cref="SerializationException">Thrown when failed to decode the message from <paramref name="payload"/>.</exception>
        public static AttributeIdValuePair Decode(byte[] payload)
        {
            var r = new BACnetReader(payload);
            return Decode(r);
        }

        /// <inheritdoc cref="IBACnetEncodable{T}.GetEncoder"/>
        public IBACnetEncoder<AttributeIdValuePair> GetEncoder()
        {
            return new Encoder();
        }
        
        /// <summary>
        /// Adapter that exposes the instance and static codec methods through the generic encoder
        /// interface.
        /// </summary>
        private class Encoder : BACnetEncoder<AttributeIdValuePair>
        {
            public override void Encode(AttributeIdValuePair data, BACnetWriter writer)
            {
                data.Encode(writer);
            }
            public override AttributeIdValuePair Decode(BACnetReader reader)
            {
                return AttributeIdValuePair.Decode(reader);
            }
        }
    }
}
