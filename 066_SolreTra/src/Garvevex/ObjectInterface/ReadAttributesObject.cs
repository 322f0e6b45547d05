namespace SolreTra.Garvevex.ObjectInterface
{
    using System;
    using System.Collections.Generic;
    using BACnet;
    using GarvevexIII.Constants;

    /// <summary>
    /// An encodable object for the ReadAttribute services.
    /// </summary>
    public class ReadAttributesObject : IEquatable<ReadAttributesObject>, IBACnetEncodable<ReadAttributesObject>
    {
        /// <summary>
        /// The context ID for the reference path.
        /// </summary>
        private const int TagReference = 0;

        /// <summary>
        /// The context ID for the list of attributes.
        /// </summary>
        private const int TagAttrList = 1;

        /// <summary>
        /// A cached instance of the <see cref="ClassAttrEncoder"/> for encoding/decoding class attributes.
        /// </summary>
        private static readonly ClassAttrEncoder AttributeEncoder = new ClassAttrEncoder();

        /// <summary>
        /// An empty list of class attributes.
        /// </summary>
        private static readonly ClassAttr[] EmptyList = new ClassAttr[0];

        /// <summary>
        /// The reference path.
        /// </summary>
        private readonly string reference;

        /// <summary>
        /// The list of attribute IDs.
        /// </summary>
        private readonly BACnetEncodableList<ClassAttr> attrs;

        /// <summary>
        /// Initializes a new instance of the <see cref="ReadAttributesObject"/> class.
        /// </summary>
        /// <param name="reference">
        /// The reference path.
        /// </param>
        /// <param name="attrs">
        /// The list of class attributes.
        /// </param>
        /// <exception cref="ArgumentNullException">
        /// Thrown when <paramref name="reference"/> is <c>null</c>; when <paramref name="attrs"/> is <c>null</c>.
        /// </exception>
        public ReadAttributesObject(string reference, IList<ClassAttr> attrs)
        {
            // Equals, GetHashCode, ToString and Encode dereference both fields with no further
            // checks, so null is rejected here.
            if (reference == null)
            {
                throw new ArgumentNullException("reference");
            }

            if (attrs == null)
            {
                throw new ArgumentNullException("attrs");
            }

            this.reference = reference;
            // Wrapping the list with the shared ClassAttrEncoder is what makes each attribute
            // encode and decode under tag 2.
            this.attrs = new BACnetEncodableList<ClassAttr>(attrs, AttributeEncoder);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ReadAttributesObject"/> class.
        /// </summary>
        public ReadAttributesObject()
            : this(string.Empty, EmptyList)
        {
        }

        /// <summary>
        /// Gets the reference path.
        /// </summary>
        public string Reference
        {
            get { return this.reference; }
        }

        /// <summary>
        /// Gets the list of class attributes.
        /// </summary>
        public IList<ClassAttr> ClassAttrs
        {
            get { return this.attrs; }
        }

        /// <summary>
        /// Compares with another object for equality.
        /// </summary>
        /// <param name="other">
        /// The other object.
        /// </param>
        /// <returns>
        /// <c>true</c> when the other object is equal to this; otherwise,
        /// <c>false</c>.
        /// </returns>
        public bool Equals(ReadAttributesObject other)
        {
            if (other == null)
            {
                return false;
            }

            // The reference is compared ordinally and case-sensitively. List equality is left to
            // BACnetEncodableList.
            return this.reference.Equals(other.reference)
                && this.attrs.Equals(other.attrs);
        }

        /// <inheritdoc/>
        public override bool Equals(object obj)
        {
            // A null object, or one of another type, becomes null through "as" and compares
            // unequal.
            return this.Equals(obj as ReadAttributesObject);
        }

        /// <inheritdoc/>
        public override int GetHashCode()
        {
            unchecked
            {
                var hash = this.reference.GetHashCode();
                // Unchecked lets the multiply wrap on overflow instead of throwing in a checked
                // build. The two hashes are combined so that swapping them changes the result.
                hash = (hash * 397) ^ this.attrs.GetHashCode();
                return hash;
            }
        }

        /// <inheritdoc/>
        public override string ToString()
        {
            return string.Format("({0}, {1})", this.reference, this.attrs);
        }

        /// <inheritdoc/>
        public IBACnetEncoder<ReadAttributesObject> GetEncoder()
        {
            return new Encoder();
        }

        /// <summary>
        /// Encodes this object into an array.
        /// </summary>
        /// <returns>Returns the encoded object.</returns>
        public byte[] Encode()
        {
            var writer = new BACnetWriter();
            this.Encode(writer);
            return writer.ToArray();
        }

        /// <inheritdoc/>
        public void Encode(BACnetWriter writer)
        {
            writer.WriteStringCS(this.reference, TagReference);
            // The attribute list sits between opening and closing context tag 1, and each entry
            // carries its own context tag 2 from ClassAttrEncoder. Decode reads the same sequence
            // in the same order, so any change here must be mirrored there or round trips fail.
            writer.WriteOpenCS(TagAttrList);
            this.attrs.Encode(writer);
            writer.WriteCloseCS(TagAttrList);
        }

        /// <summary>
        /// Decodes the payload from the reader.
        /// </summary>
        /// <param name="payload">
        /// The encoded payload.
        /// </param>
        /// <returns>
        /// Returns the decoded object.
        /// </returns>
        public static ReadAttributesObject Decode(byte[] payload)
        {
            return Decode(new BACnetReader(payload));
        }

        /// <summary>
        /// Decodes this object from the reader.
        /// </summary>
        /// <param name="reader">
        /// The reader.
        /// </param>
        /// <returns>
        /// Returns the decoded object.
        /// </returns>
        public static ReadAttributesObject Decode(BACnetReader reader)
        {
            // The order must match Encode: reference string under tag 0, then the tag 1 open, the
            // list, and the tag 1 close.
            var reference = reader.ReadStringCS(TagReference);
            reader.ReadOpenTag(TagAttrList);
            var attrs = BACnetEncodableList<ClassAttr>.Decode(reader, AttributeEncoder);
            reader.ReadCloseTag(TagAttrList);

            // Decoded values pass through the constructor, so the same null checks apply to them.
            return new ReadAttributesObject(reference, attrs);
        }

        /// <summary>
        /// The encoder for <see cref="ReadAttributesObject"/>.
        /// </summary>
        private sealed class Encoder : BACnetEncoder<ReadAttributesObject>
        {
            /// <inheritdoc/>
            public override void Encode(ReadAttributesObject data, BACnetWriter writer)
            {
                data.Encode(writer);
            }

            /// <inheritdoc/>
            public override ReadAttributesObject Decode(BACnetReader reader)
            {
                return ReadAttributesObject.Decode(reader);
            }
        }

        /// <summary>
        /// Encoder for class attributes.
        /// </summary>
        private sealed class ClassAttrEncoder : BACnetEncoder<ClassAttr>
        {
            /// <summary>
            /// The context ID the attribute.
            /// </summary>
            private const int TagAttribute = 2;

            /// <inheritdoc/>
            public override void Encode(ClassAttr data, BACnetWriter writer)
            {
                writer.WriteEnumCS(data, TagAttribute);
            }

            /// <inheritdoc/>
            public override ClassAttr Decode(BACnetReader reader)
            {
                // Entries are read back as 16-bit enumerated values and cast to ClassAttr. Values
                // outside that width do not round trip.
                return (ClassAttr)reader.ReadEnum16CS(TagAttribute);
            }
        }
    }
}
