using System;
using SolreTra.Garvevex.BACnet;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.Navigation
{
    /// <summary>
    /// Class for decoding a BACoid being returned during a delete tree reply.
    /// </summary>
    public sealed class BACoidError : IEquatable<BACoidError>, IBACnetEncodable<BACoidError>
    {
        #region Private Members

        /// <summary>
        /// BACoid being deleted during delete tree.
        /// </summary>
        private readonly ObjectIdentifier bacOid;

        /// <summary>
        /// Status of error.
        /// </summary>
        private readonly Status status;

        #endregion Private Members

        #region Constructors

        /// <summary>
        /// Default constructor
        /// </summary>
        public BACoidError()
        {
            // The object identifier is set from zero; the status field keeps the default value of
            // its type.
            this.bacOid = (ObjectIdentifier)0u;
        }

        /// <summary>
        /// Constructor for creating a BACoid error.
        /// </summary>
        /// <param name="bacOid">BACoid that created the error.</param>
        /// <param name="status">Status of the delete operation on the BACoid.</param>
        public BACoidError(ObjectIdentifier bacOid, Status status)
        {
            // No null or range check is made on either argument, so any identifier and status are
            // accepted.
            this.bacOid = bacOid;
            this.status = status;
        }

        #endregion Constructors

        #region Properties

        /// <summary>
        /// Getter for the BACoid.
        /// </summary>
        public ObjectIdentifier BACOid { get { return this.bacOid; } }

        /// <summary>
        /// Getter for the Status.
        /// </summary>
        public Status Status { get { return this.status; } }

        #endregion Properties

        /// <summary>
        /// Check the BACoid Error class to see if they are equal.
        /// </summary>
        /// <param name="other">Other BACoid Errors.</param>
        /// <returns>If the BACoid Error classes are equal.</returns>
        public bool Equals(BACoidError other)
        {
            if (other == null)
            {
                return false;
            }

            if (ReferenceEquals(this, other))
            {
                return true;
            }

            // Equality needs both the identifier and the status to match; two errors for the same
            // object with different statuses are not equal.
            if (this.BACOid.Equals(other.BACOid))
            {
                return this.Status.Equals(other.Status);
            }

            return false;
        }

        /// <summary>
        /// Check the BACoid Error class to see if they are equal.
        /// </summary>
        /// <param name="obj">Other BACoid Errors</param>
        /// <returns>If the BACoid Error classes are equal.</returns>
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

            // An exact type check is used rather than "is", so only a BACoidError instance can
            // compare equal here.
            if (obj.GetType() != typeof(BACoidError))
            {
                return false;
            }

            return Equals((BACoidError)obj);
        }

        /// <inheritdoc />
        public override int GetHashCode()
        {
            return (bacOid.GetHashCode() * 397) ^ status.GetHashCode();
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
            // Order is fixed: identifier first as an unsigned application value, then status as an
            // enumerated value. Decode reads them back in the same order.
            writer.WriteUnsignedAP((uint)this.bacOid);
            writer.WriteEnumAP(this.status);
        }

        /// <summary>
        /// Decode the value from a byte array
        /// </summary>
        /// <param name="payload">The payload to read</param>
        /// <returns>the BACoidError that has been decoded</returns>
        public static BACoidError Decode(byte[] payload)
        { 
            return BACoidError.Decode(new BACnetReader(payload)); 
        }

        /// <summary>
        /// Decode the value from a BACnetReader.
        /// </summary>
        /// <param name="reader">the BACnetReader reader to decode</param>
        /// <returns>returns a BACoidError that has been decoded</returns>
        public static BACoidError Decode(BACnetReader reader)
        {
            // The identifier travels as a plain unsigned value and is rebuilt from its 32-bit
            // form.
            ObjectIdentifier bacOid = ObjectIdentifier.FromUInt32(reader.ReadUnsignedAP());
            // The status is read as a 16-bit enumerated value and cast without checking that it
            // names a defined member.
            Status status = (Status)reader.ReadEnum16AP();

            return new BACoidError(bacOid, status);
        }

        /// <summary>
        /// Create and return the encoder class.
        /// </summary>
        /// <returns>The encoder class.</returns>
        public IBACnetEncoder<BACoidError> GetEncoder()
        {
            // A new encoder is returned on each call; it holds no state and only forwards to the
            // static Encode and Decode methods.
            return new Encoder();
        }
    
        /// <summary>
        /// Class to handle encoding the BACoid Error.
        /// </summary>
        private class Encoder : BACnetEncoder<BACoidError>
        {
            /// <summary>
            /// Encode the value into the writer provided
            /// </summary>
            /// <param name="data">The data to be encoded</param>
            /// <param name="writer">The writer object to be encoded to</param>
            public override void Encode(BACoidError data, BACnetWriter writer)
            {
                data.Encode(writer);
            }
        
            /// <summary>
            /// Decode the value from the reader provided
            /// </summary>
            /// <param name="reader">The reader object to be decoded from</param>
            public override BACoidError Decode(BACnetReader reader)
            {
                return BACoidError.Decode(reader);
            }
        }
    
    }
}
