/*
 * Holds the ordered list of TreeBACoids that an items-by-BACoid lookup asks for and converts it to
 * and from BACnet bytes. Encode concatenates each entry's own encoding without a count or
 * delimiters. Decode rebuilds the list by decoding entries until the reader's stream ends, so a
 * request has to occupy the whole payload. An empty payload yields a request with an empty list,
 * and equality and hashing go through EnumerableHelper over the entries.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;

using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.Navigation
{
    /// <summary>
    /// Represents the request to search specific bacnet objects. ItesmByBACoid.
    /// </summary>
    public sealed class ItemsByBACoidRequest : IBACnetEncodable<ItemsByBACoidRequest>, IEquatable<ItemsByBACoidRequest>
    {
        #region Private Data

        private readonly ReadOnlyCollection<TreeBACoids> treeBACOids;

        #endregion
        #region IItemsByBACoidRequest Members

        public IList<TreeBACoids> TreeBACoidsCollection { get { return this.treeBACOids; } }

        #endregion

        #region Construction
        public ItemsByBACoidRequest(IList<TreeBACoids> treeBACoids)
        {
            // Wraps the given list rather than copying it, so changes the caller later makes to
            // that list appear in the request; a null list makes the ReadOnlyCollection
            // constructor throw ArgumentNullException.
            this.treeBACOids = new ReadOnlyCollection<TreeBACoids>(treeBACoids);
        }
        #endregion

        #region IBACnetEncodable<ItemsByBACoidRequest> Members

        public bool Equals(ItemsByBACoidRequest other)
        {
            if (other == null) return false;
            if (ReferenceEquals(other, this)) return true;

            return EnumerableHelper.Equals(this.TreeBACoidsCollection, other.TreeBACoidsCollection);
        }

        public override bool Equals(Object obj)
        {
            if (obj == null) return false;
            if (ReferenceEquals(this, obj)) return true;

            // Exact runtime type check; because the class is sealed, this accepts any non-null
            // instance of this type.
            if (obj.GetType() != typeof(ItemsByBACoidRequest)) return false;

            return Equals((ItemsByBACoidRequest)obj);
        }

        public override int GetHashCode()
        {
            return EnumerableHelper.GetHashCode(this.treeBACOids);
        }

        public byte[] Encode()
        {
            var writer = new BACnetWriter();
            Encode(writer);
            return writer.ToArray();
        }

        public void Encode(BACnetWriter writer)
        {
            foreach (TreeBACoids treeId in this.treeBACOids)
            {
                treeId.Encode(writer);
            }
        }

        public static ItemsByBACoidRequest Decode(byte[] payload)
        {
            return Decode(new BACnetReader(payload));
        }

        public static ItemsByBACoidRequest Decode(BACnetReader reader)
        {
            var parsedIds = new List<TreeBACoids>();

            // Stops only at the end of the stream, so any trailing bytes are decoded as further
            // TreeBACoids entries.
            while (!reader.EndOfStream)
            {
                var item = TreeBACoids.Decode(reader);
                parsedIds.Add(item);
            }

            return new ItemsByBACoidRequest(parsedIds);
        }

        public IBACnetEncoder<ItemsByBACoidRequest> GetEncoder()
        {
            return new Encoder();
        }

        private class Encoder : BACnetEncoder<ItemsByBACoidRequest>
        {
            public override void Encode(ItemsByBACoidRequest data, BACnetWriter writer)
            {
                data.Encode(writer);
            }

            public override ItemsByBACoidRequest Decode(BACnetReader reader)
            {
                return ItemsByBACoidRequest.Decode(reader);
            }

        }
        #endregion
    }
}
