using System;

using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.Navigation
{
    /// <summary>
    /// Class TreeListDetailsReplyObject.
    /// </summary>
    public class TreeListDetailsReplyObject : IEquatable<TreeListDetailsReplyObject>, IBACnetEncodable<TreeListDetailsReplyObject>
    {
        private readonly TreeIdentifier treeIdentifier;
        private readonly Item item;

        /// <summary>
        /// Initializes a new instance of the <see cref="TreeListDetailsReplyObject"/> class.
        /// </summary>
        /// <param name="treeIdentifier">The tree identifier.</param>
        /// <param name="item">The item.</param>
        public TreeListDetailsReplyObject(TreeIdentifier treeIdentifier, Item item)
        {
            // Both parts are required, because Equals and Encode use them without null checks.
            if (treeIdentifier == null)
            {
                throw new ArgumentNullException("treeIdentifier");
            }

            if (item == null)
            {
                throw new ArgumentNullException("item");
            }

            this.treeIdentifier = treeIdentifier;
            this.item = item;
        }

        /// <summary>
        /// Gets the tree identifier.
        /// </summary>
        /// <value>The tree identifier.</value>
        public TreeIdentifier TreeIdentifier
        {
            get { return treeIdentifier; }
        }

        /// <summary>
        /// Gets the item.
        /// </summary>
        /// <value>The item.</value>
        public Item Item
        {
            get { return item; }
        }

        /// <summary>
        /// Gets the encoder.
        /// </summary>
        /// <returns>IBACnetEncoder{TreeListDetailsReplyObject}.</returns>
        public IBACnetEncoder<TreeListDetailsReplyObject> GetEncoder()
        {
            // Returns the shared instance. The encoder has no state besides constants.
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
        /// <returns>TreeListDetailsReplyObject.</returns>
        public static TreeListDetailsReplyObject Decode(BACnetReader reader)
        {
            return Encoder.Instance.Decode(reader);
        }

        /// <summary>
        /// Decodes the specified payload.
        /// </summary>
        /// <param name="payload">The payload.</param>
        /// <returns>TreeListDetailsReplyObject.</returns>
        public static TreeListDetailsReplyObject Decode(byte[] payload)
        {
            return Encoder.Instance.Decode(payload);
        }

        /// <summary>
        /// Indicates whether the current object is equal to another object of the same type.
        /// </summary>
        /// <param name="other">An object to compare with this object.</param>
        /// <returns>true if the current object is equal to the <paramref name="other">other</paramref> parameter; otherwise, false.</returns>
        public bool Equals(TreeListDetailsReplyObject other)
        {
            if (other == null)
            {
                return false;
            }

            // && binds tighter than ||, so this reads as: same reference, or else both the
            // identifier and the item are equal.
            return ReferenceEquals(this, other) || treeIdentifier.Equals(other.treeIdentifier) && item.Equals(other.item);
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
            return obj.GetType() == GetType() && Equals((TreeListDetailsReplyObject)obj);
        }

        /// <summary>
        /// Returns a hash code for this instance.
        /// </summary>
        /// <returns>A hash code for this instance, suitable for use in hashing algorithms and data structures like a hash table.</returns>
        public override int GetHashCode()
        {
            // Multiplying by 397 before the XOR usually makes swapped values hash differently.
            // unchecked lets the product wrap instead of throwing.
            unchecked
            {
                // ReSharper disable NonReadonlyMemberInGetHashCode
                return ((treeIdentifier != null ? treeIdentifier.GetHashCode() : 0) * 397) ^ (item != null ? item.GetHashCode() : 0);

                // ReSharper restore NonReadonlyMemberInGetHashCode
            }
        }

        /// <summary>
        /// Class TreeListDetailsReplyObjectEncoder.
        /// </summary>
        public class Encoder : BACnetEncoder<TreeListDetailsReplyObject>
        {
            /// <summary>
            /// The static instance of the Encoder.
            /// </summary>
            public static readonly Encoder Instance = new Encoder();

            /// <summary>
            /// Both constructed tags use context number 0 and are told apart only by nesting. The
            /// layout is: open 0, tree identifier, open 0, item, close 0, close 0.
            /// </summary>
            private const byte TagReplyOpen = 0;
            private const byte TagTreeOpen = 0;

            /// <summary>
            /// Encodes the specified data as a byte UTF-8 array.
            /// </summary>
            /// <param name="data">The data to encode.</param>
            /// <param name="writer">The writer.</param>
            public override void Encode(TreeListDetailsReplyObject data, BACnetWriter writer)
            {
                writer.WriteOpenCS(TagReplyOpen);

                // The identifier sits inside the outer pair but outside the inner one. Decode
                // reads in exactly this order.
                data.treeIdentifier.Encode(writer);
                writer.WriteOpenCS(TagTreeOpen);
                data.item.Encode(writer);
                writer.WriteCloseCS(TagTreeOpen);

                writer.WriteCloseCS(TagReplyOpen);
            }

            /// <summary>
            /// Decodes the specified reader into a new instance.
            /// </summary>
            /// <param name="reader">The reader.</param>
            /// <returns>A new instance containing the decoded values.</returns>
            public override TreeListDetailsReplyObject Decode(BACnetReader reader)
            {
                reader.ReadOpenTag(TagReplyOpen);
                TreeIdentifier identifier = TreeIdentifier.Decode(reader);

                // This second opening tag 0 starts the inner pair around the item, not another
                // reply object.
                reader.ReadOpenTag(TagTreeOpen);
                Item item = Item.Decode(reader);
                reader.ReadCloseTag(TagTreeOpen);

                reader.ReadCloseTag(TagReplyOpen);

                // The constructor checks the decoded parts for null again.
                return new TreeListDetailsReplyObject(identifier, item);
            }
        }
    }
}
