/*
 * Wraps a list of Attributes entries as the reply to a read-attributes request, handing encoding,
 * decoding, equality, hashing and text form to a BACnetEncodableList. Decode reads that list from
 * a BACnetReader and gives it to the private constructor, while Encode writes the same list to a
 * BACnetWriter. The nested Encoder exposes both directions to generic code through GetEncoder.
 */
using System;
using System.Collections.ObjectModel;
using SolreTra.Garvevex.BACnet;
using SolreTra.Garvevex.Item;


namespace SolreTra.Garvevex.ObjectInterface
{
    /// <summary>
    /// Encodable reply to a <see cref="ReadAttributesRequest"/>.
    /// </summary>
    public class ReadAttributesReply : IEquatable<ReadAttributesReply>, IBACnetEncodable<ReadAttributesReply>
    {
        /// <summary>
        /// Shared empty array backing the parameterless constructor, so a default reply holds and
        /// encodes an empty list.
        /// </summary>
        private static readonly Attributes[] EmptyList = { };

        /// <summary>
        /// Creates a new, empty ReadAttributesReply.
        /// </summary>
        public ReadAttributesReply(): this(EmptyList)
        { }

        public ReadAttributesReply(System.Collections.Generic.IList<Attributes> attributes): this(new BACnetEncodableList<Attributes>(attributes))
        { }

        private ReadAttributesReply(BACnetEncodableList<Attributes> attributes)
        {
            // Rejects a null list so the other members can use the field without null checks.
            if (attributes == null) throw new ArgumentNullException("attributes");
            this.attributes = attributes;
        }

        public ReadOnlyCollection<Attributes> Attrs => attributes;

        private readonly BACnetEncodableList<Attributes> attributes;

        public bool Equals(ReadAttributesReply other)
        {
            if (other == null)
            {
                return false;
            }

            // Equality rests on the list comparison, which keeps it consistent with GetHashCode,
            // which hashes the same list.
            return ReferenceEquals(this, other) || attributes.Equals(other.attributes);
        }

        public override bool Equals(object obj)
        {
            return Equals(obj as ReadAttributesReply);
        }

        public override int GetHashCode()
        {
            return attributes.GetHashCode();
        }

        public IBACnetEncoder<ReadAttributesReply> GetEncoder()
        {
            return new Encoder();
        }

        /// <summary>
        /// Byte-array wrapper over Encode(writer); Decode(byte[]) reads the same format back.
        /// </summary>
        public byte[] Encode()
        {
            var writer = new BACnetWriter();
            Encode(writer);
            return writer.ToArray();
        }

        public void Encode(BACnetWriter writer)
        {
            attributes.Encode(writer);
        }

        public static ReadAttributesReply Decode(byte[] payload)
        {
            return Decode(new BACnetReader(payload));
        }

        public static ReadAttributesReply Decode(BACnetReader reader)
        {
            var attribs = BACnetEncodableList<Attributes>.Decode(reader);
            return new ReadAttributesReply(attribs);
        }
        
        public override string ToString()
        {
            return attributes.ToString();
        }

        /// <summary>
        /// Forwards to the instance Encode and the static Decode, so both paths produce the same
        /// bytes.
        /// </summary>
        private sealed class Encoder: BACnetEncoder<ReadAttributesReply>
        {
            public override void Encode(ReadAttributesReply data, BACnetWriter writer)
            {
                data.Encode(writer);
            }

            public override ReadAttributesReply Decode(BACnetReader reader)
            {
                return ReadAttributesReply.Decode(reader);
            }
        }
    }
}
