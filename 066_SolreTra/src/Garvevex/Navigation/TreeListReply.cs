using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;

using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.Navigation
{
    /// <summary>
    /// Class TreeListReply.
    /// </summary>
    public class TreeListReply : IEquatable<TreeListReply>, IBACnetEncodable<TreeListReply>
    {
        /// <summary>
        /// Context tag that wraps each tree identifier on the wire.
        /// </summary>
        private const byte TagTreeId = 0;

        private readonly ReadOnlyCollection<TreeIdentifier> treeIdentifiers;

        /// <summary>
        /// Initializes a new instance of the <see cref="TreeListReply"/> class.
        /// </summary>
        /// <param name="ids">The ids.</param>
        /// <exception cref="System.ArgumentNullException">ids</exception>
        public TreeListReply(IList<TreeIdentifier> ids)
        {
            if (ids == null)
            {
                throw new ArgumentNullException("ids");
            }

            // The wrapper shares the caller's list rather than copying it, so later changes to
            // that list show through.
            treeIdentifiers = new ReadOnlyCollection<TreeIdentifier>(ids);
        }

        /// <summary>
        /// Gets the tree identifiers.
        /// </summary>
        /// <value>The tree identifiers.</value>
        public ReadOnlyCollection<TreeIdentifier> TreeIdentifiers
        {
            get { return treeIdentifiers; }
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
        public bool Equals(TreeListReply obj)
        {
            if (obj == null)
            {
                return false;
            }

            if (ReferenceEquals(this, obj))
            {
                return true;
            }

            return EnumerableHelper.Equals(obj.treeIdentifiers, treeIdentifiers);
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

            // Exact type match: a subclass instance never equals a TreeListReply.
            if (obj.GetType() != typeof(TreeListReply))
            {
                return false;
            }

            return Equals((TreeListReply)obj);
        }

        /// <summary>
        /// Returns a hash code for this instance.
        /// </summary>
        /// <returns>A hash code for this instance, suitable for use in hashing algorithms and data structures like a hash table.</returns>
        public override int GetHashCode()
        {
            // Built from the same collection that Equals compares, so equal replies hash alike.
            return EnumerableHelper.GetHashCode(treeIdentifiers);
        }

        /// <summary>
        /// Gets the encoder.
        /// </summary>
        /// <returns>IBACnetEncoder{TreeListReply}.</returns>
        public IBACnetEncoder<TreeListReply> GetEncoder()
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
            // Each identifier gets its own open/close tag 0, with no count. An empty list writes
            // nothing and decodes back to an empty list.
            foreach (TreeIdentifier treeIdentifier in treeIdentifiers)
            {
                writer.WriteOpenCS(TagTreeId);
                treeIdentifier.Encode(writer);
                writer.WriteCloseCS(TagTreeId);
            }
        }

        /// <summary>
        /// Decodes the specified payload.
        /// </summary>
        /// <param name="payload">The payload.</param>
        /// <returns>TreeListReply.</returns>
        public static TreeListReply Decode(byte[] payload)
        {
            return Decode(new BACnetReader(payload));
        }

        /// <summary>
        /// Decodes the specified reader.
        /// </summary>
        /// <param name="reader">The reader.</param>
        /// <returns>TreeListReply.</returns>
        public static TreeListReply Decode(BACnetReader reader)
        {
            List<TreeIdentifier> identifiers = new List<TreeIdentifier>();

            // Reads until the stream ends, so this reply must be the last value in the reader.
            // Anything after the list is read as if it were another opening tag 0.
            while (!reader.EndOfStream)
            {
                reader.ReadOpenTag(TagTreeId);
                identifiers.Add(TreeIdentifier.Decode(reader));
                reader.ReadCloseTag(TagTreeId);
            }

            return new TreeListReply(identifiers);
        }

        /// <summary>
        /// Class TreeIdListReplyEncoder.
        /// </summary>
        private class Encoder : BACnetEncoder<TreeListReply>
        {
            /// <summary>
            /// Encodes the specified data.
            /// </summary>
            /// <param name="data">The data.</param>
            /// <param name="writer">The writer.</param>
            public override void Encode(TreeListReply data, BACnetWriter writer)
            {
                data.Encode(writer);
            }

            /// <summary>
            /// Decodes the specified reader.
            /// </summary>
            /// <param name="reader">The reader.</param>
            /// <returns>TreeListReply.</returns>
            public override TreeListReply Decode(BACnetReader reader)
            {
                return TreeListReply.Decode(reader);
            }
        }
    }
}
