using System;
using System.Xml.Serialization;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.Navigation
{
    /// <summary>
    /// Class UpdateTreeRequest.
    /// </summary>
    public sealed class UpdateTreeRequest : IEquatable<UpdateTreeRequest>, IBACnetEncodable<UpdateTreeRequest>
    {
        /// <summary>
        /// Never null after the public constructor. Equals, GetHashCode and Encode use it without
        /// checks.
        /// </summary>
        private readonly NavTree tree;

        /// <summary>
        /// Initializes a new instance of the <see cref="UpdateTreeRequest" /> class.
        /// </summary>
        /// <param name="tree">The tree.</param>
        /// <exception cref="System.ArgumentNullException">Thrown when tree is null</exception>
        public UpdateTreeRequest(NavTree tree)
        {
            if (tree == null)
            {
                throw new ArgumentNullException("tree");
            }

            this.tree = tree;
        }

        private UpdateTreeRequest()
        {
        }

        /// <summary>
        /// Gets the tree.
        /// </summary>
        /// <value>The tree.</value>
        /// <exception cref="System.NotSupportedException">Setter is only to support XML serialization, the tree is a read-only property.</exception>
        public NavTree Tree
        {
            get { return tree; }

            // Throws on every call, including during XML deserialization. The setter exists only
            // so that the property is public read/write.
            set { throw new NotSupportedException("Setter is only to support XML serialization,Setting the NavTree property is not supported"); }
        }

        /// <summary>
        /// Indicates whether the current object is equal to another object of the same type.
        /// </summary>
        /// <param name="obj">An object to compare with this object.</param>
        /// <returns>true if the current object is equal to the <paramref name="other">other</paramref> parameter; otherwise, false.</returns>
        public bool Equals(UpdateTreeRequest obj)
        {
            if (obj == null)
            {
                return false;
            }

            if (ReferenceEquals(this, obj))
            {
                return true;
            }

            // Equality comes from the tree alone, and so does GetHashCode.
            return obj.tree.Equals(tree);
        }

        /// <summary>
        /// Determines whether the specified <see cref="System.Object" />, is equal to this instance.
        /// </summary>
        /// <param name="obj">The <see cref="System.Object" /> to compare with this instance.</param>
        /// <returns><c>true</c> if the specified <see cref="System.Object" /> is equal to this instance; otherwise, <c>false</c>.</returns>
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

            // Exact type match. The class is also sealed.
            if (obj.GetType() != typeof(UpdateTreeRequest))
            {
                return false;
            }

            return Equals((UpdateTreeRequest)obj);
        }

        /// <summary>
        /// Returns a hash code for this instance.
        /// </summary>
        /// <returns>A hash code for this instance, suitable for use in hashing algorithms and data structures like a hash table.</returns>
        public override int GetHashCode()
        {
            return tree.GetHashCode();
        }

        /// <summary>
        /// Gets the encoder.
        /// </summary>
        /// <returns>IBACnetEncoder{UpdateTreeRequest}.</returns>
        public IBACnetEncoder<UpdateTreeRequest> GetEncoder()
        {
            // The encoder holds no state, so a new one per call is equivalent to a shared one.
            return new Encoder();
        }

        /// <summary>
        /// Encodes the BACnet request.
        /// </summary>
        /// <returns>byte[][].</returns>
        public byte[] Encode()
        {
            BACnetWriter writer = new BACnetWriter();
            Encode(writer);
            return writer.ToArray();
        }

        /// <summary>
        /// Encodes the specified writer.
        /// </summary>
        /// <param name="writer">The writer.</param>
        public void Encode(BACnetWriter writer)
        {
            // The payload is the NavTree encoding alone, with no tag marking it as an update. It
            // matches a TreeReply for the same tree byte for byte.
            tree.Encode(writer);
        }

        /// <summary>
        /// Decodes the specified payload.
        /// </summary>
        /// <param name="payload">The payload.</param>
        /// <returns>UpdateTreeRequest.</returns>
        public static UpdateTreeRequest Decode(byte[] payload)
        {
            return Decode(new BACnetReader(payload));
        }

        /// <summary>
        /// Decodes the specified reader.
        /// </summary>
        /// <param name="reader">The reader.</param>
        /// <returns>UpdateTreeRequest.</returns>
        public static UpdateTreeRequest Decode(BACnetReader reader)
        {
            // The constructor's null check also applies to the decoded tree.
            return new UpdateTreeRequest(NavTree.Decode(reader));
        }

        /// <summary>
        /// Class UpdateTreeRequestEncoder.
        /// </summary>
        private class Encoder : BACnetEncoder<UpdateTreeRequest>
        {
            /// <summary>
            /// Encodes the specified data.
            /// </summary>
            /// <param name="data">The data.</param>
            /// <param name="writer">The writer.</param>
            public override void Encode(UpdateTreeRequest data, BACnetWriter writer)
            {
                data.Encode(writer);
            }

            /// <summary>
            /// Decodes the specified reader.
            /// </summary>
            /// <param name="reader">The reader.</param>
            /// <returns>UpdateTreeRequest.</returns>
            public override UpdateTreeRequest Decode(BACnetReader reader)
            {
                return UpdateTreeRequest.Decode(reader);
            }
        }
    }
}
