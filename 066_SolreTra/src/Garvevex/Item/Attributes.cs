/*
 * Pairs an object reference with a list of attribute values and enumerates those values. It
 * serializes both for BACnet through a nested encoder, writing the reference under context tag 0
 * before the value list under tag 1. Decode reads them in that order and rebuilds through the
 * public constructor, so its null checks cover decoded data too. Equality and hashing combine the
 * reference with the list's own Equals and GetHashCode.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.Item
{
    /// <summary>
    /// The attribute values of one object, with the object's reference: the reference in context
    /// tag 0, then the values in the list of context tag 1.
    /// </summary>
    public sealed class Attributes : IEnumerable<AttributeValue>, IEquatable<Attributes>, IBACnetEncodable<Attributes>
    {
        /// <summary>
        /// Encoder.Encode and Encoder.Decode depend on these tags appearing in this order.
        /// </summary>
        private const byte TagReference = 0;
        private const byte TagValues = 1;

        private readonly string reference;
        private readonly BACnetEncodableList<AttributeValue> values;

        public Attributes() : this(string.Empty, new AttributeValue[0])
        {
        }

        public Attributes(string reference, IEnumerable<AttributeValue> values)
        {
            if (reference == null)
            {
                throw new ArgumentNullException("reference");
            }

            // A null sequence is rejected here; an empty sequence is accepted and gives an empty
            // list.
            if (values == null)
            {
                throw new ArgumentNullException("values");
            }

            this.reference = reference;
            // The values are copied into a new List, so a lazy sequence is read only once, here,
            // and later changes to the caller's collection do not show up.
            this.values = new BACnetEncodableList<AttributeValue>(new List<AttributeValue>(values));
        }

        public string ReferenceString => reference;

        public IEnumerator<AttributeValue> GetEnumerator()
        {
            return values.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        public IBACnetEncoder<Attributes> GetEncoder()
        {
            return new Encoder();
        }

        /// <summary>
        /// Convenience shortcut that creates a fresh encoder and writes this instance with it.
        /// </summary>
        public void Encode(BACnetWriter writer)
        {
            GetEncoder().Encode(this, writer);
        }

        public bool Equals(Attributes other)
        {
            return other != null && reference == other.reference && values.Equals(other.values);
        }

        public override bool Equals(object obj)
        {
            return Equals(obj as Attributes);
        }

        public override int GetHashCode()
        {
            // Multiplication binds tighter than ^, so this is (reference hash × 397) XOR the list
            // hash.
            return reference.GetHashCode() * 397 ^ values.GetHashCode();
        }

        public override string ToString()
        {
            return reference + ": " + values;
        }

        private sealed class Encoder : BACnetEncoder<Attributes>
        {
            public override void Encode(Attributes data, BACnetWriter writer)
            {
                writer.WriteStringCS(data.reference, TagReference);
                writer.WriteListCS(TagValues, data.values);
            }

            public override Attributes Decode(BACnetReader reader)
            {
                // The reference is read before the list because that is the order Encode writes
                // them.
                string reference = reader.ReadStringCS(TagReference);
                return new Attributes(reference, reader.ReadListCS<AttributeValue>(TagValues));
            }
        }
    }
}
