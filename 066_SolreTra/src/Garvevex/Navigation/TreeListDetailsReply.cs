using System;
using System.Collections.Generic;

using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.Navigation
{
    /// <summary>
    /// Class TreeListDetailsReply.
    /// </summary>
    public class TreeListDetailsReply : IEquatable<TreeListDetailsReply>, IBACnetEncodable<TreeListDetailsReply>
    {
        /// <summary>
        /// One shared, stateless encoder for the reply objects, used both when encoding the list
        /// and when decoding it.
        /// </summary>
        private static readonly IBACnetEncoder<TreeListDetailsReplyObject> ObjectEncoder = TreeListDetailsReplyObject.Encoder.Instance;

        private readonly BACnetEncodableList<TreeListDetailsReplyObject> treeListDetailsReplyObjects;

        /// <summary>
        /// Initializes a new instance of the <see cref="TreeListDetailsReply"/> class.
        /// </summary>
        /// <param name="treeListDetailsReplyObjects">The tree list details reply objects.</param>
        public TreeListDetailsReply(IList<TreeListDetailsReplyObject> treeListDetailsReplyObjects)
        {
            if (treeListDetailsReplyObjects == null)
            {
                throw new ArgumentNullException("treeListDetailsReplyObjects");
            }

            // Null is rejected above. The element encoder is handed to the list so that the list
            // can encode and compare its own elements.
            this.treeListDetailsReplyObjects = new BACnetEncodableList<TreeListDetailsReplyObject>(treeListDetailsReplyObjects, ObjectEncoder);
        }

        /// <summary>
        /// Gets the tree list details replies.
        /// </summary>
        /// <value>The tree list details replies.</value>
        public IList<TreeListDetailsReplyObject> TreeListDetailsReplyObjects
        {
            get { return treeListDetailsReplyObjects; }
        }

        /// <summary>
        /// Gets the encoder.
        /// </summary>
        /// <returns>IBACnetEncoder{TreeListDetailsReply}.</returns>
        public IBACnetEncoder<TreeListDetailsReply> GetEncoder()
        {
            return Encoder.Instance;
        }

        /// <summary>
        /// Encodes the specified writer.
        /// </summary>
        /// <returns>System.Byte[].</returns>
        public byte[] Encode()
        {
            return Encoder.Instance.Encode(this);
        }

        /// <summary>
        /// Encodes the specified writer.
        /// </summary>
        /// <param name="writer">The writer.</param>
        public void Encode(BACnetWriter writer)
        {
            Encoder.Instance.Encode(this, writer);
        }

        /// <summary>
        /// Decodes the specified reader.
        /// </summary>
        /// <param name="reader">The reader.</param>
        /// <returns>TreeListDetailsReply.</returns>
        public static TreeListDetailsReply Decode(BACnetReader reader)
        {
            return Encoder.Instance.Decode(reader);
        }

        /// <summary>
        /// Decodes the specified payload.
        /// </summary>
        /// <param name="payload">The payload.</param>
        /// <returns>TreeListDetailsReply.</returns>
        public static TreeListDetailsReply Decode(byte[] payload)
        {
            return Encoder.Instance.Decode(payload);
        }

        /// <summary>
        /// Indicates whether the current object is equal to another object of the same type.
        /// </summary>
        /// <param name="other">An object to compare with this object.</param>
        /// <returns>true if the current object is equal to the <paramref name="other">other</paramref> parameter; otherwise, false.</returns>
        public bool Equals(TreeListDetailsReply other)
        {
            if (other == null)
            {
                return false;
            }

            // Equality comes from the wrapped list, and so does GetHashCode, which keeps the two
            // consistent.
            return ReferenceEquals(this, other) || treeListDetailsReplyObjects.Equals(other.treeListDetailsReplyObjects);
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
            // Exact type match: the class is not sealed, so a subclass instance never equals a
            // base instance.
            return obj.GetType() == GetType() && Equals((TreeListDetailsReply)obj);
        }

        /// <summary>
        /// Returns a hash code for this instance.
        /// </summary>
        /// <returns>A hash code for this instance, suitable for use in hashing algorithms and data structures like a hash table.</returns>
        public override int GetHashCode()
        {
            return treeListDetailsReplyObjects == null ? 0 : treeListDetailsReplyObjects.GetHashCode();
        }

        /// <summary>
        /// Class TreeListDetailsReplyArrayEncoder.
        /// </summary>
        public class Encoder : BACnetEncoder<TreeListDetailsReply>
        {
            /// <summary>
            /// The static instance of the Encoder.
            /// </summary>
            public static readonly Encoder Instance = new Encoder();

            /// <summary>
            /// Encodes the specified data as a byte UTF-8 array.
            /// </summary>
            /// <param name="data">The data to encode.</param>
            /// <param name="writer">The writer.</param>
            public override void Encode(TreeListDetailsReply data, BACnetWriter writer)
            {
                // An empty list writes no bytes at all, so an empty reply encodes to an empty
                // payload.
                if (data.treeListDetailsReplyObjects != null && data.treeListDetailsReplyObjects.Count > 0)
                {
                    data.treeListDetailsReplyObjects.Encode(writer);
                }
            }

            /// <summary>
            /// Decodes the specified reader into a new instance.
            /// </summary>
            /// <param name="reader">The reader.</param>
            /// <returns>A new instance containing the decoded values.</returns>
            public override TreeListDetailsReply Decode(BACnetReader reader)
            {
                // The decoded list goes through the public constructor, so it gets the same null
                // check and encoder as a list built in code.
                IList<TreeListDetailsReplyObject> objects = BACnetEncodableList<TreeListDetailsReplyObject>.Decode(reader, ObjectEncoder);
                return new TreeListDetailsReply(objects);
            }
        }
    }
}
