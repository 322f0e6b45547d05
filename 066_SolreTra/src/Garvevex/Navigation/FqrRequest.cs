using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.Navigation
{
    /// <summary>
    /// Representation of a fully qualified reference request for encoding.
    /// </summary>
    public class FqrRequest : IBACnetEncodable<FqrRequest>, IEquatable<FqrRequest>
    {
        #region Constants
        /// <summary>
        /// Primitive tags used to decode the reply.
        /// </summary>
        private const byte TagBacOidList = 0;
        #endregion Constants

        /// <summary>
        /// Uuids of the objects whose references are requested.
        /// </summary>
        private readonly ReadOnlyCollection<string> uuids;

        /// <summary>
        /// Constructor of the FqrRequest
        /// </summary>
        /// <param name="uuids">Uuids of the objects whose references are requested.</param>
        public FqrRequest(IList<string> uuids)
        {
            // A null list is refused; an empty list is allowed and encodes as an open tag directly
            // followed by the close tag.
            if ( uuids == null)
            {
                throw new ArgumentNullException("uuids", "Invalid uuid");
            }

            // The list is wrapped, not copied, so changes to the caller's list afterwards alter
            // what is encoded and compared.
            this.uuids = new ReadOnlyCollection<string>(uuids);
        }

        #region Overriden Methods

        /// <summary>
        /// Create and return the encoder class.
        /// </summary>
        /// <returns>The encoder class.</returns>
        public IBACnetEncoder<FqrRequest> GetEncoder()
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
            // The uuids are bracketed by opening and closing context tag 0, so a reader can find
            // the end of the list without a count.
            writer.WriteOpenCS(TagBacOidList);
            foreach (string uuid in this.uuids)
            {
                writer.WriteStringAP(uuid);
            }
            writer.WriteCloseCS(TagBacOidList);
        }

        /// <summary>
        /// Decode the value from a byte array
        /// </summary>
        /// <param name="payload">The payload to read</param>
        /// <returns>the FqrRequest that has been decoded</returns>
        public static FqrRequest Decode(byte[] payload)
        { 
            return FqrRequest.Decode(new BACnetReader(payload)); 
        }

        /// <summary>
        /// Decode the value from a BACnetReader
        /// </summary>
        /// <param name="reader">the BACnetReader reader to decode</param>
        /// <returns>returns a FqrRequest that has been decoded</returns>
        public static FqrRequest Decode(BACnetReader reader)
        {
            List<string> uuids = new List<string>();
            reader.ReadOpenTag(TagBacOidList);
            // Strings are read until the matching close tag 0 is next, so the list may be empty
            // and its length comes only from the stream.
            while (!(reader.PeekForCloseCS(TagBacOidList)))
            {
                uuids.Add(reader.ReadStringAP());
            }
            reader.ReadCloseTag(TagBacOidList);

            return new FqrRequest(uuids);
        }

        /// <summary>
        /// Compare this FqrRequest with another
        /// </summary>
        /// <param name="obj">The other FqrRequest</param>
        /// <returns>True/False</returns>
        public bool Equals(FqrRequest obj)
        {
            if (obj == null)
            {
                return false;
            }

            if (ReferenceEquals(this, obj))
            {
                return true;
            }

            // Order matters: the same uuids in a different order make unequal requests.
            return this.uuids.SequenceEqual(obj.uuids);
        }

        /// <summary>
        /// Compare this FqrRequest with another
        /// </summary>
        /// <param name="obj">The other FqrRequest</param>
        /// <returns>True/False</returns>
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

            if (obj.GetType() != typeof (FqrRequest))
            {
                return false;
            }

            return Equals((FqrRequest) obj);
         }

        /// <summary>
        /// Get the hash code for the FqrRequest object. 
        /// </summary>
        /// <returns>Hash for the FqrRequest.</returns>
        public override int GetHashCode()
        {
            int hash = 0;
            foreach (string uuid in this.uuids)
            {
                // Order-sensitive hash to match SequenceEqual; a null uuid counts as 0 and an
                // empty list hashes to 0.
                hash = (hash * 397) ^ (uuid == null ? 0 : uuid.GetHashCode());
            }

            return hash;
        }
        #endregion

        #region Encoder
        /// <summary>
        /// Encoder for an FqrRequest.
        /// </summary>
        private class Encoder : BACnetEncoder<FqrRequest>
        {
            /// <summary>
            /// Encode the value into the writer provided
            /// </summary>
            /// <param name="data">The data to be encoded</param>
            /// <param name="writer">The writer object to be encoded to</param>
            public override void Encode(FqrRequest data, BACnetWriter writer)
            {
                data.Encode(writer);
            }

            /// <summary>
            /// Decode the value from the reader provided
            /// </summary>
            /// <param name="reader">The reader object to be decoded from</param>
            public override FqrRequest Decode(BACnetReader reader)
            {
                return FqrRequest.Decode(reader);
            }
        }

        #endregion Encoder
    }
}
