using System;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.Navigation
{
    /// <summary>
    /// Class TreeReply.
    /// </summary>
    public class TreeReply : IEquatable<TreeReply>, IBACnetEncodable<TreeReply>
    {
        /// <summary>
        /// Never null: the constructor rejects null, and Equals and GetHashCode rely on that.
        /// </summary>
        private readonly NavTree tree;

        /// <summary>
        /// Initializes a new instance of the <see cref="TreeReply"/> class.
        /// </summary>
        /// <param name="tree">The tree.</param>
        public TreeReply(NavTree tree)
        {
            if (tree == null)
            {
                throw new ArgumentNullException("tree");
            }

            this.tree = tree;
        }

        /// <summary>
        /// Gets the tree.
        /// </summary>
        /// <value>The tree.</value>
        public NavTree Tree
        {
            get { return tree; }
        }

        /// <summary>
        /// Indicates whether the current object is equal to another object of the same
        /// type.
        /// </summary>
        /// <param name="obj">An object to compare with this object.</param>
        /// <returns>
        /// true if the current object is equal to the <paramref name="other" /> parameter;
        /// otherwise, false.
        /// </returns>
        public bool Equals(TreeReply obj)
        {
            if (obj == null)
            {
                return false;
            }

            if (ReferenceEquals(this, obj))
            {
                return true;
            }

            // Equality is the tree's own equality, and GetHashCode likewise uses only the tree's
            // hash.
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

            // Exact type match: a subclass instance never equals a TreeReply.
            if (obj.GetType() != typeof(TreeReply))
            {
                return false;
            }

            return Equals((TreeReply)obj);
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
        /// <returns>IBACnetEncoder{TreeReply}.</returns>
        public IBACnetEncoder<TreeReply> GetEncoder()
        {
            // The encoder holds no state, so a new one per call is equivalent to a shared one.
            return new Encoder();
        }

        /// <summary>
        /// Encodes to byte UTF-8.
        /// </summary>
        /// <returns>The byte UTF-8.</returns>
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
            // The payload is the NavTree encoding alone, with no tag or header. It is therefore
            // byte for byte the same as an UpdateTreeRequest holding the same tree.
            tree.Encode(writer);
        }

        /// <summary>
        /// Decodes the specified payload.
        /// </summary>
        /// <param name="payload">The payload.</param>
        /// <returns>TreeReply.</returns>
        public static TreeReply Decode(byte[] payload)
        {
            return Decode(new BACnetReader(payload));
        }

        /// <summary>
        /// Decodes the specified reader.
        /// </summary>
        /// <param name="reader">The reader.</param>
        /// <returns>TreeReply.</returns>
        public static TreeReply Decode(BACnetReader reader)
        {
            // Consumes only what NavTree.Decode reads, and the constructor rejects a null tree.
            return new TreeReply(NavTree.Decode(reader));
        }

        /// <summary>
        /// Class TreeReplyEncoder.
        /// </summary>
        private class Encoder : BACnetEncoder<TreeReply>
        {
            /// <summary>
            /// Encodes the specified data.
            /// </summary>
            /// <param name="data">The data.</param>
            /// <param name="writer">The writer.</param>
            public override void Encode(TreeReply data, BACnetWriter writer)
            {
                data.Encode(writer);
            }

            /// <summary>
            /// Decodes the specified reader.
            /// </summary>
            /// <param name="reader">The reader.</param>
            /// <returns>TreeReply.</returns>
            public override TreeReply Decode(BACnetReader reader)
            {
                return TreeReply.Decode(reader);
            }
        }
    }
}
