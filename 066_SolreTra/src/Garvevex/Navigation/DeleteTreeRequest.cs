using System;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.Navigation
{
    /// <summary>
    /// Class for encoding and representing a delete tree request.
    /// </summary>
    public sealed class DeleteTreeRequest : IEquatable<DeleteTreeRequest>, IBACnetEncodable<DeleteTreeRequest>
    {
        #region Private Member Variables

        /// <summary>
        /// Name of the tree to be deleted.
        /// </summary>
        private readonly string treeName;

        #endregion Private Member Variables

        #region Constructors

        /// <summary>
        /// Constructor for creating a delete tree request.
        /// </summary>
        /// <param name="treeName">Name of the tree to delete. (This will not necessarily be the name that is stored
        /// in the tree members such as children.)</param>
        public DeleteTreeRequest(string treeName)
        {
            // The name is required because Equals and GetHashCode call methods on it without a
            // null check.
            if (treeName == null)
            {
                throw new ArgumentNullException("treeName");
            }

            this.treeName = treeName;
        }

        /// <summary>
        /// Parameterless constructor left for serialization; it leaves the name null, so Equals,
        /// GetHashCode and Encode would throw.
        /// </summary>
        private DeleteTreeRequest()
        {
        }

        #endregion Constructors

        #region Properties

        /// <summary>
        /// Name of the tree to be deleted.
        /// </summary>
        public string TreeName 
        {
            get 
            { 
                return this.treeName;
            }
            set
            {
                // The setter exists only so XML serialization sees a read and write property; any
                // assignment throws.
                throw new NotSupportedException("Setter is only to support XML serialization,Setting the TreeName property is not supported");
            }
        }

        #endregion Properties

        #region public methods

        /// <summary>
        /// Check if two DeleteTreeRequests are equal.
        /// </summary>
        /// <param name="obj">The other DeleteTreeRequest to check against.</param>
        /// <returns>If the DeleteTreeRequests are equal.</returns>
        public bool Equals(DeleteTreeRequest obj)
        {
            if (obj == null)
            {
                return false;
            }

            if (ReferenceEquals(this, obj))
            {
                return true;
            }

            // The comparison is ordinal and case sensitive, so names differing only in case are
            // different requests.
            return this.TreeName.Equals(obj.TreeName);
        }

        /// <summary>
        /// Check if two DeleteTreeRequests are equal.
        /// </summary>
        /// <param name="obj">The other DeleteTreeRequest to check against.</param>
        /// <returns>If the DeleteTreeRequests are equal.</returns>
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

            if (obj.GetType() != typeof(DeleteTreeRequest))
            {
                return false;
            }

            return Equals((DeleteTreeRequest)obj);
        }

        /// <summary>
        /// Get the hashcode of the Delete Tree Request.
        /// </summary>
        /// <returns>Hash code of the request.</returns>
        public override int GetHashCode()
        {
            return this.treeName.GetHashCode();
        }

        #endregion public methods

        #region IBACnetEncodable implementation
        /// <summary>
        /// Create and return the encoder class.
        /// </summary>
        /// <returns>The encoder class.</returns>
        public IBACnetEncoder<DeleteTreeRequest> GetEncoder()
        {
            return new Encoder();
        }

        /// <summary>
        /// Encode the value into a byte array
        /// </summary>
        /// <returns>returns a byte encoded array</returns>
        public byte[] Encode()
        {
            BACnetWriter writer = new BACnetWriter();
            Encode(writer);
            return writer.ToArray();
        }

        /// <summary>
        /// [IBacnetEncodable]: Encode the value into a byte array using the BACnetWriter
        /// </summary>
        /// <param name="writer">The BACnetWriter to write the bytes to</param>
        public void Encode(BACnetWriter writer)
        {
            // The whole request is the tree name as a single application-tagged string.
            writer.WriteStringAP(this.treeName);
        }

        /// <summary>
        /// Decode the value from a byte array
        /// </summary>
        /// <param name="payload">The payload to read</param>
        /// <returns>The Delete Tree Request that has been decoded</returns>
        public static DeleteTreeRequest Decode(byte[] payload)
        { 
            return DeleteTreeRequest.Decode(new BACnetReader(payload)); 
        }

        /// <summary>
        /// Decode the value from a BACnetReader
        /// </summary>
        /// <param name="reader">the BACnetReader reader to decode</param>
        /// <returns>the delete tree request that has been decoded</returns>
        public static DeleteTreeRequest Decode(BACnetReader reader)
        {
            // A null string from the reader would make the constructor throw
            // ArgumentNullException.
            return new DeleteTreeRequest(reader.ReadStringAP());
        }

        /// <summary>
        /// Class to handle encoding the delete tree request.
        /// </summary>
        private class Encoder : BACnetEncoder<DeleteTreeRequest>
        {
            /// <summary>
            /// Encode the value into the writer provided
            /// </summary>
            /// <param name="data">The data to be encoded</param>
            /// <param name="writer">The writer object to be encoded to</param>
            public override void Encode(DeleteTreeRequest data, BACnetWriter writer)
            {
                data.Encode(writer);
            }
        
            /// <summary>
            /// Decode the value from the reader provided
            /// </summary>
            /// <param name="reader">The reader object to be decoded from</param>
            public override DeleteTreeRequest Decode(BACnetReader reader)
            {
                return DeleteTreeRequest.Decode(reader);
            }
        }
        #endregion IBACnetEncodable implementation
    }
}
