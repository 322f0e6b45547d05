using System;
using System.Collections.Generic;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.TimeSeriesData
{
    /// <summary>
    /// Represents the request to register for time series updates for a 
    /// given object.
    /// </summary>
    public class TimeSeriesRegisterObject : IEquatable<TimeSeriesRegisterObject>, IBACnetEncodable<TimeSeriesRegisterObject>
    {
        private static readonly IBACnetEncoder<TimeSeriesRegisterAttribute> RegisterAttributeEncoder = TimeSeriesRegisterAttribute.Encoder.Instance;
        /// <summary>
        /// fqr is not checked for null. Equality and the hash code treat a null fqr as an ordinary
        /// value that matches only another null.
        /// </summary>
        private readonly string fqr;

        private readonly BACnetEncodableList<TimeSeriesRegisterAttribute> registerAttributes;

        /// <summary>
        /// Constructs a new TimeSeriesRegisterObject. Must specify at least one
        /// register attribute.
        /// 
        /// May throw an ArgumentNullException if registerAttributes is null.
        ///
        /// May throw an ArgumentOutOfRangeException if registerAttributes only
        /// contains zero entries.
        /// </summary>
        /// <param name="fqr">The object to register attributes for.</param>
        /// <param name="registerAttributes">The attributes to register for on the given object.</param>
        public TimeSeriesRegisterObject(string fqr, IList<TimeSeriesRegisterAttribute> registerAttributes)
        {
            // At least one attribute is required. A null list throws ArgumentNullException and an
            // empty list throws ArgumentOutOfRangeException. Decoding relies on the same checks.
            if (registerAttributes == null)
            {
                throw new ArgumentNullException("registerAttributes");
            }

            if (registerAttributes.Count == 0)
            {
                throw new ArgumentOutOfRangeException("registerAttributes", "Must contain at least one attribute to register for");
            }

            this.fqr = fqr;
            // The caller's attribute list is wrapped with the shared attribute encoder so that the
            // list can encode its items in Encoder.Encode.
            this.registerAttributes = new BACnetEncodableList<TimeSeriesRegisterAttribute>(registerAttributes, RegisterAttributeEncoder);
        }

        /// <summary>
        /// Returns the fully qualified reference to the object this register
        /// object is registering for.
        /// </summary>
        public string Fqr => fqr;

        /// <summary>
        /// Returns the list of register attributes specified in this object.
        /// </summary>
        public IList<TimeSeriesRegisterAttribute> RegisterAttributes => registerAttributes;

        /// <summary>
        /// Returns an encoder for the data type.
        /// </summary>
        /// <returns>The IBACnetEncoder used to encode this type.</returns>
        public IBACnetEncoder<TimeSeriesRegisterObject> GetEncoder()
        {
            return Encoder.Instance;
        }

        /// <summary>
        /// Encodes this object to a byte array.
        /// </summary>
        /// <returns>The byte array representing the encoded object.</returns>
        public byte[] Encode()
        {
            return Encoder.Instance.Encode(this);
        }

        /// <summary>
        /// Encodes this object into a BACnetWriter. This method is used
        /// to compose encodable types together.
        /// </summary>
        /// <param name="writer">The BACnetWriter used to push data into the byte array.</param>
        public void Encode(BACnetWriter writer)
        {
            Encoder.Instance.Encode(this, writer);
        }

        /// <summary>
        /// Decodes this type from a BACnet message.
        /// </summary>
        /// <param name="reader">The decoding reader need to parse the message.</param>
        /// <returns>The object decoded from the reader.</returns>
        public static TimeSeriesRegisterObject Decode(BACnetReader reader)
        {
            return Encoder.Instance.Decode(reader);
        }

        /// <summary>
        /// Decodes this type from a BACnet message stored in a byte array.
        /// </summary>
        /// <param name="payload">The byte array containing BACnet encoded data.</param>
        /// <returns>The object decoded from the byte array.</returns>
        public static TimeSeriesRegisterObject Decode(byte[] payload)
        {
            return Encoder.Instance.Decode(payload);
        }

        /// <summary>
        /// Indicates whether the current object is equal to another object of the same type.
        /// </summary>
        public bool Equals(TimeSeriesRegisterObject other)
        {
            if (other == null)
            {
                return false;
            }

            if (ReferenceEquals(this, other))
            {
                return true;
            }

            // The static object.Equals handles a null on either side before calling the list's own
            // Equals.
            return string.Equals(fqr, other.fqr) && Equals(registerAttributes, other.registerAttributes);
        }

        /// <summary>
        /// Determines whether the specified object is equal to the current object.
        /// </summary>
        /// <param name="obj">The object to compare with the current object. </param>
        /// <returns>
        /// true if the specified object  is equal to the current object; otherwise, false.
        /// </returns>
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

            return obj.GetType() == GetType() && Equals((TimeSeriesRegisterObject)obj);
        }

        /// <summary>
        /// Returns the hash code for this instance.
        /// </summary>
        /// <returns>A 32-bit signed integer that is the hash code for this instance. </returns>
        public override int GetHashCode()
        {
            unchecked
            {
                // The fqr hash is multiplied by 397 and XORed with the list hash, with null
                // contributing 0. unchecked lets the multiplication wrap instead of throwing in a
                // checked build.
                return ((fqr != null ? fqr.GetHashCode() : 0) * 397) 
                    ^ (registerAttributes != null ? registerAttributes.GetHashCode() : 0);
            }
        }

        /// <summary>
        /// Encodes and decodes TimeSeriesRegisterObject for BACnet.
        /// </summary>
        [BACnetEncoder(Version = 2)]
        public class Encoder : BACnetEncoder<TimeSeriesRegisterObject>
        {
            /// <summary>
            /// The layout is the fqr under tag 0, followed by one or more attributes that each
            /// begin with tag 1 (see TimeSeriesRegisterAttribute.Encoder).
            /// </summary>
            private const int TagFqr = 0;
            private const int TagAttribute = 1;
            /// <summary>
            /// The singleton instance of the BACnetEncoder.
            /// </summary>
            public static readonly Encoder Instance = new Encoder();

            /// <summary>
            /// Encodes an object as a sequence of bytes into a BACnetWriter.
            /// </summary>
            /// <param name="data">The object to be encoded.</param>
            /// <param name="writer">The BACnetWriter to receive the encoded bytes.</param>
            public override void Encode(TimeSeriesRegisterObject data, BACnetWriter writer)
            {
                writer.WriteStringCS(data.Fqr, TagFqr);
                // The decoder below reads the attributes by peeking for tag 1 rather than through
                // BACnetEncodableList.Decode. This list's encoding and that loop must therefore
                // agree on the layout.
                data.registerAttributes.Encode(writer);
            }

            /// <summary>
            /// Decodes an object from a sequence of bytes contained in a BACnetReader
            /// </summary>
            /// <param name="reader">The BACnetReader containing the encoded bytes to be decoded.</param>
            /// <returns>The decoded object</returns>
            public override TimeSeriesRegisterObject Decode(BACnetReader reader)
            {
                var fqr = reader.ReadStringCS(TagFqr);
                var attributes = new List<TimeSeriesRegisterAttribute>();

                // Each attribute decode consumes its leading tag-1 enum, so the loop always
                // advances. It stops at the first tag other than 1. If no attribute follows, the
                // constructor throws.
                while (reader.PeekAtTagNumberCS() == TagAttribute)
                {
                    attributes.Add(RegisterAttributeEncoder.Decode(reader));
                }

                return new TimeSeriesRegisterObject(fqr, attributes);
            }
        }
    }
}
