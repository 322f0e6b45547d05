/*
 * Holds one object's reply as a reference string and a list of attribute replies, and serializes
 * it for BACnet through a nested encoder returned by GetEncoder. The encoder writes the reference
 * under context tag 0 and then the list under tag 1. Decode reads them in the same order and
 * rebuilds through the public constructor, so the null check on the reference applies to decoded
 * data as well. Equality and hashing combine the reference with the list's own Equals and
 * GetHashCode.
 */
using System;
using System.Collections.Generic;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.CovServer
{
    /// <summary>
    /// The reply for one registered object: its reference and the reply of each of its attributes.
    /// </summary>
    public class RegisterReplyObject : IEquatable<RegisterReplyObject>, IBACnetEncodable<RegisterReplyObject>
    {
        /// <summary>
        /// Encode and Decode must use the same tags in the same order, or decoding reads the wrong
        /// field.
        /// </summary>
        private const byte TagReference = 0;
        private const byte TagAttributes = 1;

        private readonly string reference;
        private readonly BACnetEncodableList<RegisterReplyAttribute> attributes;

        /// <summary>
        /// Gives an empty reference and an empty attribute list, not nulls.
        /// </summary>
        public RegisterReplyObject() : this(string.Empty, new RegisterReplyAttribute[0])
        {
        }

        public RegisterReplyObject(string reference, IList<RegisterReplyAttribute> attributes)
        {
            if (reference == null)
            {
                throw new ArgumentNullException("reference");
            }

            this.reference = reference;
            this.attributes = new BACnetEncodableList<RegisterReplyAttribute>(attributes);
        }

        public string Reference => reference;

        public IList<RegisterReplyAttribute> Attributes => attributes;

        public IBACnetEncoder<RegisterReplyObject> GetEncoder()
        {
            return new Encoder();
        }

        public bool Equals(RegisterReplyObject other)
        {
            return other != null && reference == other.reference && attributes.Equals(other.attributes);
        }

        public override bool Equals(object obj)
        {
            return Equals(obj as RegisterReplyObject);
        }

        public override int GetHashCode()
        {
            // Multiplication binds tighter than ^, so this is (reference hash × 397) XOR the list
            // hash.
            return reference.GetHashCode() * 397 ^ attributes.GetHashCode();
        }

        private sealed class Encoder : BACnetEncoder<RegisterReplyObject>
        {
            public override void Encode(RegisterReplyObject data, BACnetWriter writer)
            {
                writer.WriteStringCS(data.reference, TagReference);
                writer.WriteListCS(TagAttributes, data.attributes);
            }

            public override RegisterReplyObject Decode(BACnetReader reader)
            {
                // The reference is read first because the wire order is tag 0 before tag 1.
                string reference = reader.ReadStringCS(TagReference);
                return new RegisterReplyObject(reference, reader.ReadListCS<RegisterReplyAttribute>(TagAttributes));
            }
        }
    }
}
