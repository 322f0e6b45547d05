using SolreTra.Garvevex.BACnet;
using System;

namespace SolreTra.Garvevex.TrendLog
{
    /// <summary>
    /// A TLM reply log data object.
    /// </summary>
    public class TLMReplyLogDataObject : IEquatable<TLMReplyLogDataObject>, IBACnetEncodable<TLMReplyLogDataObject>
    {
        /// <summary>
        /// A constructor.
        /// </summary>
        public TLMReplyLogDataObject(BACnetValue value, bool? reliable, uint? failure)
        {
            // Value and Failure are alternatives. The encoder writes the failure only when Value
            // is null.
            Value = value;
            Failure = failure;
            Reliable = reliable;
            encoder = new Encoder();
        }

        /// <summary>
        /// A constructor.
        /// </summary>
        public TLMReplyLogDataObject()
        {
            // This leaves Value null, so encoding writes a failure code of zero.
            encoder = new Encoder();
        }

        /// <summary>
        /// Gets the failure.
        /// </summary>
        public uint? Failure { get; }

        /// <summary>
        /// Gets the value.
        /// </summary>
        public BACnetValue Value { get; }

        /// <summary>
        /// Gets the reliable.
        /// </summary>
        public bool? Reliable { get; }

        /// <summary>
        /// Encodes this object and returns it as a byte array.
        /// </summary>
        /// <returns> A byte array. </returns>
        public byte[] Encode()
        {
            var writer = new BACnetWriter();
            encoder.Encode(this, writer);
            return writer.ToArray();
        }

        /// <summary>
        /// Encodes this object to BACnetWriter.
        /// </summary>
        public void Encode(BACnetWriter writer)
        {
            encoder.Encode(this, writer);
        }

        /// <summary>
        /// Decodes a byte array.
        /// </summary>
        /// <returns> A TLMReplyLogDataObject. </returns>
        public new static TLMReplyLogDataObject Decode(byte[] encodedPayload)
        {
            var encoder = new Encoder();
            return encoder.Decode(encodedPayload);
        }

        /// <summary>
        /// Decodes a BACnetReader.
        /// </summary>
        public new static TLMReplyLogDataObject Decode(BACnetReader reader)
        {
            var encoder = new Encoder();
            return encoder.Decode(reader);
        }

        /// <summary>
        /// Returns a value that indicates whether the values of the specified object are equal to the values of this instance.
        /// </summary>
        /// <returns>
        /// True if the values of both instances are equal; otherwise, False.
        /// </returns>
        public override bool Equals(object obj)
        {
            return Compare(obj);
        }

        /// <inheritdoc />
        public override int GetHashCode()
        {
            int hash = 1;
            hash = (31 * hash) + (Failure == null ? 0 : Failure.GetHashCode());
            hash = (31 * hash) + (Reliable == null ? 0 : Reliable.GetHashCode());
            hash = (31 * hash) + (Value == null ? 0 : Value.GetHashCode());
            return hash;
        }

        /// <inheritdoc />
        public override string ToString()
        {
            // With no value, the string shows the failure code. A null failure gives "Failure:"
            // with nothing after it.
            if (Value == null)
            {
                // A null Failure prints as empty here, because ToString on a null nullable returns
                // an empty string.
                return "Failure:" + Failure.ToString();
            }
            return Value.ToString();
        }

        /// <summary>
        /// Returns a value that indicates whether the values of the specified object are equal to the values of this instance.
        /// </summary>
        /// <returns>
        /// True if the values of both instances are equal; otherwise, False.
        /// </returns>
        public bool Equals(TLMReplyLogDataObject other)
        {
            return Compare(other);
        }

        /// <summary>
        /// This should be used if looking for a specific encoder.
        /// </summary>
        /// <returns> IBACnetEncoder&lt;TLMReplyLogDataObject&gt; </returns>
        public IBACnetEncoder<TLMReplyLogDataObject> GetEncoder()
        {
            return encoder;
        }

        /// <summary>
        /// Compares the object of type TLMReplyLogDataObject.
        /// </summary>
        private bool Compare(object obj)
        {
            if (obj == null)
            {
                return false;
            }

            if (ReferenceEquals(this, obj))
            {
                return true;
            }

            if (!(obj is TLMReplyLogDataObject))
            {
                return false;
            }

            var other = (TLMReplyLogDataObject)obj;

            if (Failure == null)
            {
                if (other.Failure != null)
                {
                    return false;
                }
            }
            else if (!Failure.Equals(other.Failure))
            {
                return false;
            }

            if (Reliable == null)
            {
                if (other.Reliable != null)
                {
                    return false;
                }
            }
            else if (!Reliable.Equals(other.Reliable))
            {
                return false;
            }

            if (Value == null)
            {
                if (other.Value != null)
                {
                    return false;
                }
            }
            else if (!Value.Equals(other.Value))
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// A private class for supporting a BACnet encoder/decoder for this class.
        /// </summary>
        private sealed class Encoder : BACnetEncoder<TLMReplyLogDataObject>
        {
            /// <inheritdoc />
            public override void Encode(TLMReplyLogDataObject data, BACnetWriter writer)
            {
                // A record is either a failure code or a value wrapped in open and close tags,
                // never both.
                if (data.Value == null)
                {
                    // A missing failure code is written as zero.
                    writer.WriteUnsignedCS(data.Failure.GetValueOrDefault(), TAG_FAILURE);
                }
                else
                {
                    // The value and the optional reliability flag sit between an open tag and a
                    // close tag with the same number. That is how Decode tells a value from a
                    // failure.
                    writer.WriteOpenCS(TAG_OPEN);
                    writer.WriteAnyAP(data.Value);
                    if (data.Reliable != null)
                    {
                        writer.WriteBooleanAP(data.Reliable.Value);
                    }

                    writer.WriteCloseCS(TAG_OPEN);
                }
            }

            /// <inheritdoc />
            public override TLMReplyLogDataObject Decode(BACnetReader reader)
            {
                // This starts as None and not null; a decoded failure record sets it to
                // null.
                BACnetValue value = BACnetValue.None;
                uint? failure = null;
                bool? reliable = null;
                if (reader.PeekForOpenCS(TAG_OPEN))
                {
                    reader.ReadOpenTag(TAG_OPEN);
                    // An empty open and close pair decodes as a record with no value and
                    // reliability false, not null.
                    if (reader.PeekForCloseCS(TAG_OPEN))
                    {
                        reader.ReadCloseTag(TAG_OPEN);
                        return new TLMReplyLogDataObject(value, false, failure);
                    }
                    value = reader.ReadAnyAP();
                    if (reader.PeekForAP() && reader.PeekAtTagNumber() == TAG_OPEN)
                    {
                        reliable = reader.ReadBooleanAP();
                    }

                    // The closing tag must follow the value and the optional flag. Anything else
                    // between them makes this read fail.
                    reader.ReadCloseTag(TAG_OPEN);
                }
                else
                {
                    // Anything not starting with the open tag is read as a failure code.
                    failure = reader.ReadUnsignedCS(TAG_FAILURE);
                    value = null;
                }

                return new TLMReplyLogDataObject(value, reliable, failure);
            }
        }

        /// <summary>
        /// The encoder.
        /// </summary>
        private readonly Encoder encoder;

        /// <summary>
        /// The failure tag.
        /// </summary>
        private const byte TAG_FAILURE = 2;

        /// <summary>
        /// The open tag.
        /// </summary>
        private const byte TAG_OPEN = 1;
    }
}
