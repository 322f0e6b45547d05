using System;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.Navigation
{
    /// <summary>
    /// Class for encoding and representing a delete item request.
    /// </summary>
    public sealed class DeleteItemRequest : IEquatable<DeleteItemRequest>, IBACnetEncodable<DeleteItemRequest>
    {
        #region Private Member Variables

        /// <summary>
        /// Primitive tag number
        /// </summary>
        private const byte TagReference = 0;

        /// <summary>
        /// Tree being deleted from.
        /// </summary>
        private readonly TreeIdentifier treeId;

        /// <summary>
        /// Object Indentifier being deleted.
        /// </summary>
        private readonly ObjectIdentifier bacOid;

        /// <summary>
        /// Only needed if deleting an object based on the bacOid (an object can exist multiple times in a tree if it's
        /// given a reference when added).
        /// </summary>
        private readonly string reference;

        #endregion Private Member Variables

        #region Constructors

        /// <summary>
        /// Constructor for delete item request.
        /// </summary>
        /// <param name="treeId">Tree being deleted from.</param>
        /// <param name="bacOid">Object identifier being deleted.</param>
        /// <param name="reference">Reference being deleted (if bacOid was removed using a reference).</param>
        public DeleteItemRequest(TreeIdentifier treeId, ObjectIdentifier bacOid, string reference)
        {
            // A tree is required because it is always encoded first; the identifier and reference
            // are not checked.
            if (treeId == null)
            {
                throw new ArgumentNullException("treeId");
            }

            this.treeId = treeId;
            this.bacOid = bacOid;
            // A null reference means the item is addressed by identifier alone, and no reference
            // field is written when encoding.
            this.reference = reference;
        }

        /// <summary>
        /// Constructor for delete item object.
        /// </summary>
        /// <param name="treeId">The tree that the item will be deleted from.</param>
        /// <param name="bacOid">BACOid to be deleted from the tree.</param>
        public DeleteItemRequest(TreeIdentifier treeId, ObjectIdentifier bacOid)
            : this(treeId, bacOid, null)
        {
        }

        /// <summary>
        /// Parameterless constructor left for serialization; an instance made this way has a null
        /// tree and cannot be encoded or hashed.
        /// </summary>
        private DeleteItemRequest()
        {
        }

        #endregion Constructors


        #region Convenience Constructors

        /// <summary>
        /// Convenience Constructor for delete item object.
        /// </summary>
        /// <param name="treeName">Name of the tree to be deleted</param>
        /// <param name="treeRevision">Tree revision.</param>
        /// <param name="bacOid">BACOid to be deleted from the tree.</param>
        public DeleteItemRequest(string treeName, uint treeRevision, ObjectIdentifier bacOid)
            : this(new TreeIdentifier(treeName, treeRevision), bacOid, null)
        {
        
        }

        /// <summary>
        /// Convenience Constructor for delete item object.
        /// </summary>
        /// <param name="treeName">Name of the tree to be deleted</param>
        /// <param name="treeRevision">Tree revision.</param>
        /// <param name="bacOid">BACOid to be deleted from the tree.</param>
        /// <param name="reference">Reference to the BACOid to be deleted.</param>
        public DeleteItemRequest(string treeName, uint treeRevision, ObjectIdentifier bacOid, string reference)
            : this(new TreeIdentifier(treeName, treeRevision), bacOid, reference)
        {
        }

        #endregion Convenience Constructors

        #region Properties

        /// <summary>
        /// Getter the Tree name.
        /// </summary>
        public TreeIdentifier TreeIdentifier 
        { 
            get 
            { 
                return this.treeId; 
            }
            set
            {
                // The setter exists only so XML serialization sees a read and write property; any
                // assignment throws, which keeps the request unchanged once built.
                throw new NotSupportedException("Setter is only to support XML serialization,Setting the TreeIdentifier property is not supported");
            }
        }

        /// <summary>
        /// Getter for the BACoid.
        /// </summary>
        public ObjectIdentifier ObjectIdentifier 
        { 
            get 
            { 
                return this.bacOid; 
            }
            set
            {
                throw new NotSupportedException("Setter is only to support XML serialization,Setting the ObjectIdentifier property is not supported");
            }
        }

        /// <summary>
        /// Getter for the reference.
        /// </summary>
        public string Reference 
        { 
            get 
            { 
                return this.reference; 
            } 
            set
            {
                // Assignment always throws, so the reference is fixed at construction.
                throw new NotSupportedException("Setter is only to support XML serialization,Setting the ObjectIdentifier property is not supported");
            }
        }

        #endregion Properties

        #region Public Methods
        
        /// <summary>
        /// Check if this request is equal to another delete item request.
        /// </summary>
        /// <param name="other">Other delete item request to check against.</param>
        /// <returns>If the DeleteItemRequests are equal.</returns>
        public bool Equals(DeleteItemRequest other)
        {
            if (other == null)
            {
                return false;
            }

            if (ReferenceEquals(this, other))
            {
                return true;
            }

            if (this.TreeIdentifier.Equals(other.TreeIdentifier))
            {
                if (this.ObjectIdentifier.Equals(other.ObjectIdentifier))
                {
                    // String.Equals treats two null references as equal, so two requests without a
                    // reference still match.
                    return String.Equals(this.Reference, other.Reference);
                }
            }

            return false;
        }

        /// <summary>
        /// Check if this request is equal to another delete item request.
        /// </summary>
        /// <param name="obj">Other delete item request to check against.</param>
        /// <returns>If the DeleteItemRequests are equal.</returns>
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

            if (obj.GetType() != typeof(DeleteItemRequest))
            {
                return false;
            }

            return Equals((DeleteItemRequest)obj);
        }

        /// <summary>
        /// Get the hash code of the delete item request
        /// </summary>
        /// <returns>The hash code of the delete item request.</returns>
        public override int GetHashCode()
        {
            // Multiplying by 397 before each XOR mixes the fields so swapped values hash
            // differently; a null reference adds 0.
            return (((this.treeId.GetHashCode() * 397) ^ this.bacOid.GetHashCode()) * 397)
                ^ (this.reference == null ? 0 : this.reference.GetHashCode());
        }

        #endregion Public Methods
        
        #region IBACnetEncodable Interface Implementation

        /// <summary>
        /// Create and return the encoder class.
        /// </summary>
        /// <returns>The encoder class.</returns>
        public IBACnetEncoder<DeleteItemRequest> GetEncoder()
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
            this.treeId.Encode(writer);
            writer.WriteUnsignedAP((uint)this.bacOid);

            // The reference is optional on the wire: it is written only when not null, under
            // context tag 0, after the tree and identifier.
            if (this.reference != null)
            {
                writer.WriteStringCS(this.reference, TagReference);
            }
        }

        /// <summary>
        /// Decode the value from a byte array
        /// </summary>
        /// <param name="payload">The payload to read</param>
        /// <returns>the DeleteItemRequest that has been decoded</returns>
        public static DeleteItemRequest Decode(byte[] payload)
        { 
            return DeleteItemRequest.Decode(new BACnetReader(payload)); 
        }

        /// <summary>
        /// Decode the value from a BACnetReader.
        /// </summary>
        /// <param name="reader">the BACnetReader reader to decode</param>
        /// <returns>returns a DeleteItemRequest that has been decoded</returns>
        public static DeleteItemRequest Decode(BACnetReader reader)
        {
            TreeIdentifier treeIdentifier = TreeIdentifier.Decode(reader);
            ObjectIdentifier oid = (ObjectIdentifier)reader.ReadUnsignedAP();

            // After the identifier, a context tag 0 signals a reference; any other next tag is
            // left unread for the caller and the request is built without a reference.
            if (reader.PeekAtTagNumberCS() == TagReference)
            {
                string reference = reader.ReadStringCS(TagReference);
                return new DeleteItemRequest(treeIdentifier, oid, reference);
            }

            return new DeleteItemRequest(treeIdentifier, oid);
        }

        /// <summary>
        /// Class to handle encoding the delete item request.
        /// </summary>
        private class Encoder : BACnetEncoder<DeleteItemRequest>
        {
            /// <summary>
            /// Encode the value into the writer provided
            /// </summary>
            /// <param name="data">The data to be encoded</param>
            /// <param name="writer">The writer object to be encoded to</param>
            public override void Encode(DeleteItemRequest data, BACnetWriter writer)
            {
                data.Encode(writer);
            }

            /// <summary>
            /// Decode the value from the reader provided
            /// </summary>
            /// <param name="reader">The reader object to be decoded from</param>
            public override DeleteItemRequest Decode(BACnetReader reader)
            {
                return DeleteItemRequest.Decode(reader);
            }
        }

        #endregion IBACnetEncodable Interface Implementation
    }
}
