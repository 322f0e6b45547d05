using System;
using System.Collections.Generic;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.TimeSeriesData
{
    /// <summary>
    /// Represents the overall request to register for time series updates.
    /// </summary>
    public class TimeSeriesRegister : IEquatable<TimeSeriesRegister>, IBACnetEncodable<TimeSeriesRegister>
    {
        /// <summary>
        /// One shared per-item encoder is used both to wrap lists in the constructor and to decode
        /// them, so built and decoded registers carry the same item format.
        /// </summary>
        private static readonly IBACnetEncoder<TimeSeriesRegisterObject> RegisterObjectEncoder = TimeSeriesRegisterObject.Encoder.Instance;

        private readonly BACnetEncodableList<TimeSeriesRegisterObject> timeSeriesRegisterObjects;

        /// <summary>
        /// Creates a new TimeSeriesRegister
        /// </summary>
        /// <param name="timeSeriesRegisterObjects">List of time series register objects to register</param>
        public TimeSeriesRegister(IList<TimeSeriesRegisterObject> timeSeriesRegisterObjects)
        {
            // A null list is rejected here. An empty list is accepted, unlike the object and
            // update messages, which require at least one entry.
            if (timeSeriesRegisterObjects == null)
            {
                throw new ArgumentNullException();
            }

            // The caller's list is wrapped together with the per-item encoder, which lets the list
            // encode itself inside the Encoder below.
            this.timeSeriesRegisterObjects = new BACnetEncodableList<TimeSeriesRegisterObject>(timeSeriesRegisterObjects, RegisterObjectEncoder);
        }

        /// <summary>
        /// Returns the list of time series register objects
        /// </summary>
        public IList<TimeSeriesRegisterObject> TimeSeriesRegisterObjects => timeSeriesRegisterObjects;

        /// <summary>
        /// Returns an encoder for the data type.
        /// </summary>
        /// <returns>The IBACnetEncoder used to encode this type.</returns>
        public IBACnetEncoder<TimeSeriesRegister> GetEncoder()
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
        public static TimeSeriesRegister Decode(BACnetReader reader)
        {
            return Encoder.Instance.Decode(reader);
        }

        /// <summary>
        /// Decodes this type from a BACnet message stored in a byte array.
        /// </summary>
        /// <param name="payload">The byte array containing BACnet encoded data.</param>
        /// <returns>The object decoded from the byte array.</returns>
        public static TimeSeriesRegister Decode(byte[] payload)
        {
            return Encoder.Instance.Decode(payload);
        }

        /// <summary>
        /// Indicates whether the current object is equal to another object of the same type.
        /// </summary>
        public bool Equals(TimeSeriesRegister other)
        {
            if (other == null)
            {
                return false;
            }

            // Equality and GetHashCode both defer to the wrapped list. If either one changes,
            // change the other so equal registers still hash alike.
            return ReferenceEquals(this, other) || timeSeriesRegisterObjects.Equals(other.timeSeriesRegisterObjects);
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

            // An exact type match is required, so an instance of a derived type never equals a
            // base instance, even with the same list.
            return obj.GetType() == GetType() && Equals((TimeSeriesRegister)obj);
        }

        /// <summary>
        /// Returns the hash code for this instance.
        /// </summary>
        /// <returns>A 32-bit signed integer that is the hash code for this instance. </returns>
        public override int GetHashCode()
        {
            return timeSeriesRegisterObjects.GetHashCode();
        }

        /// <summary>
        /// Encodes and decodes TimeSeriesRegister for BACnet.
        /// </summary>
        [BACnetEncoder(Version = 2)]
        public class Encoder : BACnetEncoder<TimeSeriesRegister>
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
            public override void Encode(TimeSeriesRegister data, BACnetWriter writer)
            {
                // An empty list writes no bytes at all, so an empty register encodes to an empty
                // payload.
                if (data.TimeSeriesRegisterObjects != null && data.TimeSeriesRegisterObjects.Count > 0)
                {
                    data.timeSeriesRegisterObjects.Encode(writer);
                }
            }

            /// <summary>
            /// Decodes an object from a sequence of bytes contained in a BACnetReader
            /// </summary>
            /// <param name="reader">The BACnetReader containing the encoded bytes to be decoded.</param>
            /// <returns>The decoded object</returns>
            public override TimeSeriesRegister Decode(BACnetReader reader)
            {
                // Decoding goes through the public constructor, so a decoded register is subject
                // to the same null check as a built one.
                return new TimeSeriesRegister(BACnetEncodableList<TimeSeriesRegisterObject>.Decode(reader, RegisterObjectEncoder));
            }
        }
    }
}
