using System;
using System.Collections.ObjectModel;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.ObjectInterface
{
    /// <summary>
    /// Encodable owner object for a Read-Attributes request. Use this object to read
    /// the attributes of one or more objects.
    /// </summary>
    public class ReadAttributesRequest: IEquatable<ReadAttributesRequest>, IBACnetEncodable<ReadAttributesRequest>
    {
        /// <summary>
        /// A sequence of one or more attributes representing objects and their attributes to be read.
        /// </summary>
        public ReadOnlyCollection<ReadAttributesObject> Objects => objects;

        /// <summary>
        /// Creates a new ReadAttributesRequest.
        /// </summary>
        /// <param name="objects">one or more attributes of objects to be read</param>
        public ReadAttributesRequest(System.Collections.Generic.IList<ReadAttributesObject> objects)
        {
            // This is the only constructor, so Decode also comes through here and the decoded list
            // gets a fresh wrapper around it.
            this.objects = new BACnetEncodableList<ReadAttributesObject>(objects);
        }

        private readonly BACnetEncodableList<ReadAttributesObject> objects;

        /// <summary>
        /// Determines whether two objects are equal.
        /// </summary>
        /// <param name="other">the other object</param>
        /// <returns>true when the contents of both objects are the same, false otherwise</returns>
        public bool Equals(ReadAttributesRequest other)
        {
            // There is no reference shortcut here. Even the same instance is compared by content
            // through the list.
            return other != null && objects.Equals(other.objects);
        }

        /// <summary>
        /// Determines whether two objects are equal.
        /// </summary>
        /// <param name="obj">the other object</param>
        /// <returns>true when the contents of both objects are the same, false otherwise</returns>
        public override bool Equals(object obj)
        {
            return Equals(obj as ReadAttributesRequest);
        }

        /// <summary>
        /// Returns the hash code.
        /// </summary>
        /// <returns>the object's hash code</returns>
        public override int GetHashCode()
        {
            // Hashes the same list that Equals compares, so equal requests give equal hashes.
            return objects.GetHashCode();
        }

        /// <summary>
        /// Returns the object as a string.
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            return objects.ToString();
        }

        #region IBACnetEncodable<ReadAttributesRequest> Members

        /// <summary>
        /// Encoder holds no state, so a new one on each call behaves the same as any other.
        /// </summary>
        public IBACnetEncoder<ReadAttributesRequest> GetEncoder()
        {
            return new Encoder();
        }

        private sealed class Encoder: BACnetEncoder<ReadAttributesRequest>
        {
            public override void Encode(ReadAttributesRequest data, BACnetWriter writer)
            {
                data.Encode(writer);
            }

            /// <summary>
            /// Decodes RA-Request from the reader's internal buffer.
            /// </summary>
            /// <param name="reader">reader</param>
            /// <returns>RA-Request</returns>
            public override ReadAttributesRequest Decode(BACnetReader reader)
            {
                return ReadAttributesRequest.Decode(reader);
            }
        }

        /// <summary>
        /// Encodes this object.
        /// </summary>
        /// <returns>a byte array containing the encoded data</returns>
        public byte[] Encode()
        {
            var writer = new BACnetWriter();
            Encode(writer);
            return writer.ToArray();
        }

        /// <summary>
        /// Encodes this object.
        /// </summary>
        /// <param name="writer">the BACnetWriter</param>
        public void Encode(BACnetWriter writer)
        {
            // The wire form is only the object list, with nothing written before or after it.
            // Decode(reader) must read back exactly this.
            objects.Encode(writer);
        }

        /// <summary>
        /// Decodes an RA-Request.
        /// </summary>
        /// <param name="payload">byte array to decode from</param>
        /// <returns>request</returns>
        public static ReadAttributesRequest Decode(byte[] payload)
        {
            return Decode(new BACnetReader(payload));
        }

        /// <summary>
        /// Decodes an RA-Request.
        /// </summary>
        /// <param name="reader">a BACnetReader</param>
        /// <returns>request</returns>
        public static ReadAttributesRequest Decode(BACnetReader reader)
        {
            // Mirrors Encode(writer), so any change to the format has to be made on both sides.
            var objects = BACnetEncodableList<ReadAttributesObject>.Decode(reader);
            return new ReadAttributesRequest(objects);
        }

        #endregion
    }
}
