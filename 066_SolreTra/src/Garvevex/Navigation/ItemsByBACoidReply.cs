/*
 * Carries the reply to an items-by-BACoid lookup as a read-only, ordered list of
 * TreeItemOrBACoidError entries and converts it to and from BACnet bytes. Encode writes the
 * entries back to back with no count or framing, so Decode keeps reading entries until the reader
 * reaches the end of its stream. A reply therefore has to fill the whole payload, and an empty
 * payload decodes to an empty reply. Equality and hashing both go through EnumerableHelper over
 * the entries.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;

using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.Navigation
{
    /// <summary>
    /// Represents the reply to an itemsbybacoid request call.
    /// </summary>
    public sealed class ItemsByBACoidReply : IEquatable<ItemsByBACoidReply>, IBACnetEncodable<ItemsByBACoidReply>
    {
        #region Private Data

        private readonly ReadOnlyCollection<TreeItemOrBACoidError> treeItems;

        #endregion

        #region Construction

        public ItemsByBACoidReply(IList<TreeItemOrBACoidError> items)
        {
            // Wraps the caller's list instead of copying it, so later changes to that list show
            // through; a null list makes the ReadOnlyCollection constructor throw
            // ArgumentNullException.
            this.treeItems = new ReadOnlyCollection<TreeItemOrBACoidError>(items);
        }

        #endregion

        #region IItemsByBACoidReply Members

        public IList<TreeItemOrBACoidError> TreeItems { get { return this.treeItems; } }

        public bool Equals(ItemsByBACoidReply other)
        {
            if (other == null) return false;
            if (ReferenceEquals(other, this)) return true;

            return EnumerableHelper.Equals(this.TreeItems, other.TreeItems);
        }

        public override bool Equals(Object obj)
        {
            // The is test rejects both null and every other type; because the class is sealed, no
            // subclass instance can reach the typed Equals.
            if (!(obj is ItemsByBACoidReply)) return false;

            return Equals((ItemsByBACoidReply)obj);
        }

        public override int GetHashCode()
        {
            return EnumerableHelper.GetHashCode(this.treeItems);
        }

        #endregion
        #region IBACnetEncodable<ItemsByBACoidReply> Members

        public IBACnetEncoder<ItemsByBACoidReply> GetEncoder()
        {
            return new Encoder();
        }

        private class Encoder : BACnetEncoder<ItemsByBACoidReply>
        {
            #region IBACnetEncoder<ItemsByBACoidReply> Members

            public override void Encode(ItemsByBACoidReply data, BACnetWriter writer)
            {
                data.Encode(writer);
            }

            public override ItemsByBACoidReply Decode(BACnetReader reader)
            {
                return ItemsByBACoidReply.Decode(reader);
            }

            #endregion
        }

        #endregion

        public byte[] Encode()
        {
            var writer = new BACnetWriter();
            Encode(writer);
            return writer.ToArray();
        }

        public void Encode(BACnetWriter writer)
        {
            foreach (TreeItemOrBACoidError item in this.treeItems)
            {
                item.Encode(writer);
            }
        }

        public static ItemsByBACoidReply Decode(byte[] payload)
        {
            return Decode(new BACnetReader(payload));
        }

        public static ItemsByBACoidReply Decode(BACnetReader reader)
        {
            var parsedItems = new List<TreeItemOrBACoidError>();

            // Reads until the stream ends, so this reply cannot be followed by any other data in
            // the same reader.
            while (!reader.EndOfStream)
            {
                var item = TreeItemOrBACoidError.Decode(reader);
                parsedItems.Add(item);
            }

            return new ItemsByBACoidReply(parsedItems);
        }
    }
}
