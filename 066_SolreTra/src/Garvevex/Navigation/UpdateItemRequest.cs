using SolreTra.GarvevexIII.Constants;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Xml.Serialization;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.Navigation
{
    /// <summary>
    /// Class UpdateItemRequest.
    /// </summary>
    public sealed class UpdateItemRequest : IEquatable<UpdateItemRequest>, IBACnetEncodable<UpdateItemRequest>
    {
        /// <summary>
        /// Context tag number of the optional reference string.
        /// </summary>
        private const byte TagReference = 0;
        /// <summary>
        /// Context tag number of the constructed pair that wraps each attribute id/value entry. It
        /// differs from TagReference, so Decode can tell the two apart by peeking.
        /// </summary>
        private const byte TagAttributeIdValueList = 3;

        private readonly TreeIdentifier treeId;
        private readonly ObjectIdentifier bacOid;
        private readonly string userName;
        private readonly ObjectCategory objectCategory;
        private readonly uint sequenceNumber;
        private readonly string reference;
        /// <summary>
        /// Mutable collection. SerializableAttributeValues exposes it directly, while
        /// AttributeValues hands out a read-only view over it.
        /// </summary>
        private readonly Collection<AttributeIdValuePair> attributeValues;

        /// <summary>
        /// Initializes a new instance of the <see cref="UpdateItemRequest" /> class.
        /// </summary>
        /// <param name="treeId">Identifies the tree in which the action will be applied.</param>
        /// <param name="bacOid">The object identifier which will identifie the item within the tree which the action will be applied.</param>
        /// <param name="userName">The name of the user.</param>
        /// <param name="objectCategory">The object category.</param>
        /// <param name="sequenceNumber">The sequence number.</param>
        /// <param name="reference">The reference.</param>
        /// <param name="attributeValues">The attribute values.</param>
        /// <exception cref="System.ArgumentNullException">
        /// Thrown when treeId is null or
        /// userName is null
        /// </exception>
        public UpdateItemRequest(TreeIdentifier treeId, ObjectIdentifier bacOid, string userName, ObjectCategory objectCategory, uint sequenceNumber, string reference, IList<AttributeIdValuePair> attributeValues)
        {
            if (treeId == null)
            {
                throw new ArgumentNullException("treeId");
            }

            // Only treeId and userName are checked. A null reference is allowed and means the
            // reference is left off the wire.
            if (userName == null)
            {
                throw new ArgumentNullException("userName");
            }

            this.treeId = treeId;
            this.bacOid = bacOid;
            this.userName = userName;
            this.objectCategory = objectCategory;
            this.sequenceNumber = sequenceNumber;
            this.reference = reference;
            // Collection<T> wraps the given list rather than copying it, so later changes to the
            // caller's list show through. A null list becomes a fresh empty collection, so
            // attributeValues is never null after this constructor.
            this.attributeValues = attributeValues != null ? new Collection<AttributeIdValuePair>(attributeValues) : new Collection<AttributeIdValuePair>(new List<AttributeIdValuePair>());
        }

        private UpdateItemRequest()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="UpdateItemRequest"/> class.
        /// </summary>
        /// <param name="treeId">Identifies the tree in which the action will be applied.</param>
        /// <param name="bacOid">The object identifier which will identifie the item within the tree which the action will be applied.</param>
        /// <param name="userName">The name of the user.</param>
        /// <param name="objectCategory">The object category.</param>
        /// <param name="sequenceNumber">The sequence number.</param>
        /// <param name="reference">The reference.</param>
        /// <exception cref="System.ArgumentNullException">
        /// Thrown when treeId is null or
        /// userName is null
        /// </exception>
        public UpdateItemRequest(TreeIdentifier treeId, ObjectIdentifier bacOid, string userName, ObjectCategory objectCategory, uint sequenceNumber, string reference)
            : this(treeId, bacOid, userName, objectCategory, sequenceNumber, reference, null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="UpdateItemRequest"/> class.
        /// </summary>
        /// <param name="treeId">Identifies the tree in which the action will be applied.</param>
        /// <param name="bacOid">The object identifier which will identifie the item within the tree which the action will be applied.</param>
        /// <param name="userName">The name of the user.</param>
        /// <param name="objectCategory">The object category.</param>
        /// <param name="sequenceNumber">The sequence number.</param>
        /// <exception cref="System.ArgumentNullException">
        /// Thrown when treeId is null or
        /// userName is null
        /// </exception>
        public UpdateItemRequest(TreeIdentifier treeId, ObjectIdentifier bacOid, string userName, ObjectCategory objectCategory, uint sequenceNumber)
            : this(treeId, bacOid, userName, objectCategory, sequenceNumber, null, null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="UpdateItemRequest"/> class.
        /// </summary>
        /// <param name="treeId">Identifies the tree in which the action will be applied.</param>
        /// <param name="bacOid">The object identifier which will identifie the item within the tree which the action will be applied.</param>
        /// <param name="userName">The name of the user.</param>
        /// <param name="objectCategory">The object category.</param>
        /// <param name="sequenceNumber">The sequence number.</param>
        /// <param name="attributeValues">The attribute values.</param>
        /// <exception cref="System.ArgumentNullException">
        /// Thrown when treeId is null or
        /// userName is null
        /// </exception>
        public UpdateItemRequest(TreeIdentifier treeId, ObjectIdentifier bacOid, string userName, ObjectCategory objectCategory, uint sequenceNumber, IList<AttributeIdValuePair> attributeValues)
            : this(treeId, bacOid, userName, objectCategory, sequenceNumber, null, attributeValues)
        {
        }

        /// <summary>
        /// Gets the tree identifier.
        /// </summary>
        /// <value>The tree identifier.</value>
        /// <exception cref="System.NotSupportedException">Setter is only to support XML serialization, the TreeIdentifier is a read-only property.</exception>
        public TreeIdentifier TreeIdentifier
        {
            get { return treeId; }

            // XmlSerializer only writes public properties that have a setter, which is why one is
            // declared. Every call to it throws, including calls made during XML deserialization.
            set { throw new NotSupportedException("Setter is only to support XML serialization,Setting the TreeIdentifier property is not supported"); }
        }

        /// <summary>
        /// Gets the object identifier.
        /// </summary>
        /// <value>The object identifier.</value>
        /// <exception cref="System.NotSupportedException">Setter is only to support XML serialization, the ObjectIdentifier is a read-only property.</exception>
        public ObjectIdentifier ObjectIdentifier
        {
            get { return bacOid; }

            set { throw new NotSupportedException("Setter is only to support XML serialization,Setting the ObjectIdentifier property is not supported"); }
        }

        /// <summary>
        /// Gets the name of the user.
        /// </summary>
        /// <value>The name of the user.</value>
        /// <exception cref="System.NotSupportedException">Setter is only to support XML serialization, the UserName is a read-only property.</exception>
        public string UserName
        {
            get { return userName; }

            set { throw new NotSupportedException("Setter is only to support XML serialization, the UserName property is not supported"); }
        }

        /// <summary>
        /// Gets the object category.
        /// </summary>
        /// <value>The object category.</value>
        /// <exception cref="System.NotSupportedException">Setter is only to support XML serialization, the ObjectCategory is a read-only property.</exception>
        public ObjectCategory ObjectCategory
        {
            get { return objectCategory; }

            set { throw new NotSupportedException("Setter is only to support XML serialization,Setting the ObjectCategory property is not supported"); }
        }

        /// <summary>
        /// Gets the sequence number.
        /// </summary>
        /// <value>The sequence number.</value>
        /// <exception cref="System.NotSupportedException">Setter is only to support XML serialization, the SequenceNumber is a read-only property.</exception>
        public uint SequenceNumber
        {
            get { return sequenceNumber; }

            set { throw new NotSupportedException("Setter is only to support XML serialization,Setting the SequenceNumber property is not supported"); }
        }

        /// <summary>
        /// Gets the reference.
        /// </summary>
        /// <value>The reference.</value>
        /// <exception cref="System.NotSupportedException">Setter is only to support XML serialization, the Reference is a read-only property.</exception>
        public string Reference
        {
            get { return reference; }

            set { throw new NotSupportedException("Setter is only to support XML serialization,Setting the Reference property is not supported"); }
        }

        /// <summary>
        /// Gets the attribute values.
        /// </summary>
        /// <value>The attribute values.</value>
        [XmlIgnore]
        public ReadOnlyCollection<AttributeIdValuePair> AttributeValues
        {
            // Returns a new read-only wrapper on each call, and it reflects later changes made
            // through SerializableAttributeValues. XmlIgnore keeps the XML output from listing the
            // attributes twice.
            get { return new ReadOnlyCollection<AttributeIdValuePair>(attributeValues); }
        }

        /// <summary>
        /// Gets the serializable attribute values.
        /// </summary>
        /// <value>The serializable attribute values.</value>
        /// <exception cref="System.NotSupportedException">Setter is only to support XML serialization, the AttributeValues is a read-only property.</exception>
        [XmlElement(ElementName = "AttributeValues")]
        public Collection<AttributeIdValuePair> SerializableAttributeValues
        {
            // Returns the inner collection itself, so changes made through it alter this request's
            // equality, hash code and encoding.
            get { return attributeValues; }

            set { throw new NotSupportedException("Setter is only to support XML serialization,Setting the AttributeValues property is not supported"); }
        }

        /// <summary>
        /// Indicates whether the current object is equal to another object of the same type.
        /// </summary>
        /// <param name="other">An object to compare with this object.</param>
        /// <returns>true if the current object is equal to the <paramref name="other">other</paramref> parameter; otherwise, false.</returns>
        public bool Equals(UpdateItemRequest other)
        {
            if (other == null)
            {
                return false;
            }

            // treeId and userName are non-null after any public constructor, so they are
            // dereferenced here without checks.
            if (!treeId.Equals(other.treeId))
            {
                return false;
            }

            if (!bacOid.Equals(other.bacOid))
            {
                return false;
            }

            if (!userName.Equals(other.userName))
            {
                return false;
            }

            if (!objectCategory.Equals(other.objectCategory))
            {
                return false;
            }

            if (!sequenceNumber.Equals(other.sequenceNumber))
            {
                return false;
            }

            // String == is ordinal and null-safe: two null references are equal, and null never
            // equals a non-null string.
            if (reference != other.reference)
            {
                return false;
            }

            return EnumerableHelper.Equals(attributeValues, other.attributeValues);
        }

        /// <summary>
        /// Determines whether the specified <see cref="System.Object" />, is equal to this instance.
        /// </summary>
        /// <param name="obj">The <see cref="System.Object" /> to compare with this instance.</param>
        /// <returns><c>true</c> if the specified <see cref="System.Object" /> is equal to this instance; otherwise, <c>false</c>.</returns>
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

            if (obj.GetType() != typeof(UpdateItemRequest))
            {
                return false;
            }

            return Equals((UpdateItemRequest)obj);
        }

        /// <summary>
        /// Returns a hash code for this instance.
        /// </summary>
        /// <returns>A hash code for this instance, suitable for use in hashing algorithms and data structures like a hash table.</returns>
        public override int GetHashCode()
        {
            // unchecked lets the repeated multiply by 397 wrap on overflow instead of throwing.
            // Every field that Equals compares is folded in, and a null reference contributes 0.
            unchecked
            {
                // ReSharper disable NonReadonlyMemberInGetHashCode
                int hashCode = treeId.GetHashCode();
                hashCode = (hashCode * 397) ^ bacOid.GetHashCode();
                hashCode = (hashCode * 397) ^ userName.GetHashCode();
                hashCode = (hashCode * 397) ^ objectCategory.GetHashCode();
                hashCode = (hashCode * 397) ^ sequenceNumber.GetHashCode();
                hashCode = (hashCode * 397) ^ (reference == null ? 0 : reference.GetHashCode());
                hashCode = (hashCode * 397) ^ EnumerableHelper.GetHashCode(attributeValues);
                return hashCode;

                // ReSharper restore NonReadonlyMemberInGetHashCode
            }
        }

        /// <summary>
        /// Gets the encoder.
        /// </summary>
        /// <returns>IBACnetEncoder{UpdateItemRequest}.</returns>
        public IBACnetEncoder<UpdateItemRequest> GetEncoder()
        {
            return new Encoder();
        }

        /// <summary>
        /// Encodes the specified writer.
        /// </summary>
        /// <param name="writer">The writer.</param>
        public void Encode(BACnetWriter writer)
        {
            // Fixed order, all application-tagged: tree identifier, object identifier as unsigned,
            // user name, category as enumerated, then sequence number. Decode reads in the same
            // order, so any change here must be mirrored there.
            treeId.Encode(writer);

            writer.WriteUnsignedAP((uint)bacOid);
            writer.WriteStringAP(userName);
            writer.WriteEnumAP(objectCategory);
            writer.WriteUnsignedAP(sequenceNumber);

            // A null reference is left out entirely rather than written as empty. Decode detects
            // it by peeking for context tag 0.
            if (reference != null)
            {
                writer.WriteStringCS(reference, TagReference);
            }

            // Each pair sits in its own open/close tag 3, with no count. Decode stops at the first
            // element that is not an opening tag 3.
            foreach (AttributeIdValuePair pair in AttributeValues)
            {
                writer.WriteOpenCS(TagAttributeIdValueList);
                pair.Encode(writer);
                writer.WriteCloseCS(TagAttributeIdValueList);
            }
        }

        /// <summary>
        /// Encodes to byte UTF-8.
        /// </summary>
        /// <returns>The byte UTF-8.</returns>
        public byte[] Encode()
        {
            BACnetWriter writer = new BACnetWriter();
            Encode(writer);
            return writer.ToArray();
        }

        /// <summary>
        /// Decodes the specified reader.
        /// </summary>
        /// <param name="reader">The reader.</param>
        /// <returns>UpdateItemRequest.</returns>
        public static UpdateItemRequest Decode(BACnetReader reader)
        {
            TreeIdentifier treeId = TreeIdentifier.Decode(reader);

            // Reverses the cast in Encode: the identifier travels as a plain unsigned value.
            ObjectIdentifier bacOid = (ObjectIdentifier)reader.ReadUnsignedAP();

            string userName = reader.ReadStringAP();

            ObjectCategory objectCategory = (ObjectCategory)reader.ReadEnum16AP();

            uint sequenceNumber = reader.ReadUnsignedAP();

            // A next tag number other than 0 means no reference was sent. An opening tag 3 also
            // takes this branch, since 3 differs from 0.
            if (reader.PeekAtTagNumberCS() != TagReference)
            {
                List<AttributeIdValuePair> attributeValues = new List<AttributeIdValuePair>();
                while (reader.PeekForOpenCS(TagAttributeIdValueList))
                {
                    reader.ReadOpenTag(TagAttributeIdValueList);
                    AttributeIdValuePair attrIdVal = AttributeIdValuePair.Decode(reader);
                    attributeValues.Add(attrIdVal);
                    reader.ReadCloseTag(TagAttributeIdValueList);
                }

                // Both constructors give an empty attribute collection when no pairs were read.
                // This split only chooses the overload; the result is the same.
                if (attributeValues.Count > 0)
                {
                    return new UpdateItemRequest(treeId, bacOid, userName, objectCategory, sequenceNumber, null, attributeValues);
                }

                return new UpdateItemRequest(treeId, bacOid, userName, objectCategory, sequenceNumber);
            }

            // A reference was present, and any attribute pairs follow it.
            string reference = reader.ReadStringCS(TagReference);

            List<AttributeIdValuePair> attributes = new List<AttributeIdValuePair>();
            while (reader.PeekForOpenCS(TagAttributeIdValueList))
            {
                reader.ReadOpenTag(TagAttributeIdValueList);
                AttributeIdValuePair attrIdVal = AttributeIdValuePair.Decode(reader);
                attributes.Add(attrIdVal);
                reader.ReadCloseTag(TagAttributeIdValueList);
            }

            // As above, the result is the same whichever constructor is chosen when the list is
            // empty.
            if (attributes.Count > 0)
            {
                return new UpdateItemRequest(treeId, bacOid, userName, objectCategory, sequenceNumber, reference, attributes);
            }

            return new UpdateItemRequest(treeId, bacOid, userName, objectCategory, sequenceNumber, reference);
        }

        /// <summary>
        /// Decodes the specified payload.
        /// </summary>
        /// <param name="payload">The payload.</param>
        /// <returns>UpdateItemRequest.</returns>
        public static UpdateItemRequest Decode(byte[] payload)
        {
            return Decode(new BACnetReader(payload));
        }

        /// <summary>
        /// Class UpdateItemRequestEncoder.
        /// </summary>
        private class Encoder : BACnetEncoder<UpdateItemRequest>
        {
            /// <summary>
            /// Encodes the specified data.
            /// </summary>
            /// <param name="data">The data.</param>
            /// <param name="writer">The writer.</param>
            public override void Encode(UpdateItemRequest data, BACnetWriter writer)
            {
                data.Encode(writer);
            }

            /// <summary>
            /// Decodes the specified reader.
            /// </summary>
            /// <param name="reader">The reader.</param>
            /// <returns>UpdateItemRequest.</returns>
            public override UpdateItemRequest Decode(BACnetReader reader)
            {
                return UpdateItemRequest.Decode(reader);
            }
        }
    }
}
