using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.Navigation
{
    /// <summary>
    /// Class for encoding and representing a fully qualified reference reply.
    /// </summary>
    public sealed class FqrReply : IEquatable<FqrReply>, IBACnetEncodable<FqrReply>
    {
        /// <summary>
        /// Constructor creating a FqrReply.
        /// </summary>
        /// <param name="references">List of references.</param>
        public FqrReply(IList<DataOrError<string, ReferenceError>> references)
        {
            // A null list leaves References null; Encode then throws when it iterates, and
            // equality and hashing go through EnumerableHelper with that null.
            if (references != null)
                this.References = new ReadOnlyCollection<DataOrError<string, ReferenceError>>(references);
        }

        /// <summary>
        /// Getter for the references.
        /// </summary>
        public IList<DataOrError<string, ReferenceError>> References { get; private set; }
        
        /// <summary>
        /// Check if two references reply objects are equal to each other.
        /// </summary>
        /// <param name="other">Other object to check against.</param>
        /// <returns>If this and the other object are equal.</returns>
        public bool Equals(FqrReply other)
        {
            if (other == null)
            {
                return false;
            }

            if (ReferenceEquals(other, this))
            {
                return true;
            }

            return EnumerableHelper.Equals(this.References, other.References);
        }
        
        /// <summary>
        /// Check if two references reply objects are equal to each other.
        /// </summary>
        /// <param name="obj">Other object to check against.</param>
        /// <returns>If this and the other object are equal.</returns>
        public override bool Equals(object obj)
        {
            // The "is" test also rejects null, and passes a null argument on to Equals(FqrReply),
            // which returns false for it.
            if (!(obj is FqrReply))
            {
                return false;
            }

            return Equals((FqrReply)obj);
        }
        
        /// <summary>
        /// Generate a hash code for the references reply object.
        /// </summary>
        /// <returns>Hash code of the object.</returns>
        public override int GetHashCode()
        {
            return EnumerableHelper.GetHashCode(this.References);
        }
        
        #region IBACnetEncodable Implementation

        /// <summary>
        /// Create and return the encoder class.
        /// </summary>
        /// <returns>The encoder class.</returns>
        public IBACnetEncoder<FqrReply> GetEncoder()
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
            // Entries are written back to back with no enclosing tags or count, so the reply must
            // be the rest of the stream for Decode to find its end.
            foreach (DataOrError<string, ReferenceError> childRef in this.References)
            { 
                childRef.Encode(writer);
            }
        }

        /// <summary>
        /// Decode the value from a byte array
        /// </summary>
        /// <param name="payload">The payload to read</param>
        /// <returns>the FqrReply that has been decoded</returns>
        public static FqrReply Decode(byte[] payload)
        { 
            return FqrReply.Decode(new BACnetReader(payload)); 
        }

        /// <summary>
        /// Decode the value from a BACnetReader
        /// </summary>
        /// <param name="reader">the BACnetReader reader to decode</param>
        /// <returns>returns a FqrReply that has been decoded</returns>
        public static FqrReply Decode(BACnetReader reader)
        {
            List<DataOrError<string, ReferenceError>> references = new List<DataOrError<string, ReferenceError>>();
            // Decoding consumes every remaining byte, so nothing may follow this reply in the same
            // reader. An empty stream gives an empty list, not null.
            while (!(reader.EndOfStream))
            {
                references.Add(DataOrError<string, ReferenceError>.Decode(reader));
            }

            return new FqrReply(references);
        }

        /// <summary>
        /// Class to handle encoding the FQR reply.
        /// </summary>
        private class Encoder : BACnetEncoder<FqrReply>
        {
            /// <summary>
            /// Encode the value into the writer provided
            /// </summary>
            /// <param name="data">The data to be encoded</param>
            /// <param name="writer">The writer object to be encoded to</param>
            public override void Encode(FqrReply data, BACnetWriter writer)
            {
                data.Encode(writer);
            }

            /// <summary>
            /// Decode the value from the reader provided
            /// </summary>
            /// <param name="reader">The reader object to be decoded from</param>
            public override FqrReply Decode(BACnetReader reader)
            {
                return FqrReply.Decode(reader);
            }
        }
        #endregion IBACnetEncodable Implementation
    }
}
