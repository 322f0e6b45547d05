using System;
using System.Collections.Generic;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.TimeSeriesData
{
    /// <summary>
    /// Represents an update containing one or more time series points.
    /// </summary>
    public class TimeSeriesUpdate : IEquatable<TimeSeriesUpdate>, IBACnetEncodable<TimeSeriesUpdate>
    {
        private static readonly BACnetEncoder<TimeSeriesUpdatePoint> UpdatePointEncoder = TimeSeriesUpdatePoint.Encoder.Instance;
        private readonly BACnetEncodableList<TimeSeriesUpdatePoint> points;

        /// <summary>
        /// Creates a new TimeSeriesUpdate
        /// </summary>
        /// <param name="points">List of time series update points</param>
        public TimeSeriesUpdate(IList<TimeSeriesUpdatePoint> points)
            : this(new BACnetEncodableList<TimeSeriesUpdatePoint>(points, UpdatePointEncoder))
        {
        }

        /// <summary>
        /// Creates a new TimeSeriesUpdate
        /// </summary>
        /// <param name="points">List of time series update points</param>
        public TimeSeriesUpdate(BACnetEncodableList<TimeSeriesUpdatePoint> points)
        {
            // An update must hold at least one point. A null list throws ArgumentNullException and
            // an empty list throws ArgumentOutOfRangeException, and this applies to decoded
            // updates too.
            if (points == null)
            {
                throw new ArgumentNullException("points");
            }

            if (points.Count == 0)
            {
                throw new ArgumentOutOfRangeException("points", "Must contain at least one point in this update");
            }

            // The given list instance is stored as it is. Points returns that same instance, so
            // later changes to it are visible here and change both equality and the hash code.
            this.points = points;
        }

        /// <summary>
        /// Returns the list of points in this update.
        /// </summary>
        public BACnetEncodableList<TimeSeriesUpdatePoint> Points => points;

        /// <summary>
        /// Returns an encoder for the data type.
        /// </summary>
        /// <returns>The IBACnetEncoder used to encode this type.</returns>
        public IBACnetEncoder<TimeSeriesUpdate> GetEncoder()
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
        public static TimeSeriesUpdate Decode(BACnetReader reader)
        {
            return Encoder.Instance.Decode(reader);
        }

        /// <summary>
        /// Decodes this type from a BACnet message stored in a byte array.
        /// </summary>
        /// <param name="payload">The byte array containing BACnet encoded data.</param>
        /// <returns>The object decoded from the byte array.</returns>
        public static TimeSeriesUpdate Decode(byte[] payload)
        {
            return Encoder.Instance.Decode(payload);
        }

        /// <summary>
        /// Indicates whether the current object is equal to another object of the same type.
        /// </summary>
        public bool Equals(TimeSeriesUpdate other)
        {
            if (other == null)
            {
                return false;
            }

            if (ReferenceEquals(this, other))
            {
                return true;
            }

            // The static object.Equals handles nulls and then defers to the list's own Equals.
            return Equals(points, other.points);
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

            if (obj.GetType() != GetType())
            {
                return false;
            }

            return Equals((TimeSeriesUpdate)obj);
        }

        /// <summary>
        /// Returns the hash code for this instance.
        /// </summary>
        /// <returns>A 32-bit signed integer that is the hash code for this instance. </returns>
        public override int GetHashCode()
        {
            // The hash code comes from the point list, matching Equals. Changing the list after
            // the update is placed in a hashed collection changes the hash it is filed under.
            return points.GetHashCode();
        }

        /// <summary>
        /// Encodes and decodes TimeSeriesUpdate for BACnet.
        /// </summary>
        [BACnetEncoder(Version = 2)]
        public class Encoder : BACnetEncoder<TimeSeriesUpdate>
        {
            /// <summary>
            /// The singleton instance of the BACnetEncoder.
            /// </summary>
            public static readonly Encoder Instance = new Encoder();

            /// <summary>
            /// Encodes an object as a sequence of bytes into a BACnetWriter.
            /// </summary>
            /// <param name="data">The object to be encoded.</param>
            /// <param name="writer">The BACnetWriter to receive the encoded bytes.</param>
            public override void Encode(TimeSeriesUpdate data, BACnetWriter writer)
            {
                // The encoding is the point list alone, with no tag of this message's own around
                // it.
                data.points.Encode(writer);
            }

            /// <summary>
            /// Decodes an object from a sequence of bytes contained in a BACnetReader
            /// </summary>
            /// <param name="reader">The BACnetReader containing the encoded bytes to be decoded.</param>
            /// <returns>The decoded object</returns>
            public override TimeSeriesUpdate Decode(BACnetReader reader)
            {
                // Decoding reads the list with the same point encoder used for encoding. The
                // result then passes through the constructor's non-empty check.
                return new TimeSeriesUpdate(BACnetEncodableList<TimeSeriesUpdatePoint>.Decode(reader, UpdatePointEncoder));
            }
        }
    }
}
