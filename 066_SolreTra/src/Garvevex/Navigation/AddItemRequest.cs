using System;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.Navigation
{
    /// <summary>
    /// Describes the BACnet request for <see cref="Tree"/> service AddItem.
    /// </summary>
    public sealed class AddItemRequest: IEquatable<AddItemRequest>, IBACnetEncodable<AddItemRequest>
    {
        private const byte TagItem = 0;

        private readonly TreeIdentifier treeId;
        private readonly Item item;

        /// <summary>
        /// Initializes a new instance of the <see cref="AddItemRequest"/> class.
        /// </summary>
        /// <param name="treeId">The tree identifier. Cannot be <c>null</c>.</param>
        /// <param name="item">The item. Cannot be <c>null</c>.</param>
        /// <exception cref="ArgumentNullException">Thrown when <paramref name="treeId"/> or <paramref name="item"/> is <c>null</c>.</exception>
        public AddItemRequest(TreeIdentifier treeId, Item item)
        {
            // Both values are required, so Equals and GetHashCode can dereference them without
            // checks on any instance built this way.
            if (treeId == null)
            {
                throw new ArgumentNullException("treeId");
            }

            if (item == null)
            {
                throw new ArgumentNullException("item");
            }

            this.treeId = treeId;
            this.item = item;
        }
        
        /// <summary>
        /// Leaves both fields null and exists only for serializers; Equals and GetHashCode on such
        /// an instance throw.
        /// </summary>
        private AddItemRequest()
        {
        }
       
        /// <summary>
        /// Gets the tree identifier where <see cref="Item"/> will be added.
        /// </summary>
        public TreeIdentifier TreeIdentifier 
        {
            get { return treeId; }
            // The setter always throws; it is present only so XML serialization sees a read/write
            // property.
            set { throw new NotSupportedException("Setter is only to support XML serialization,"+ "Setting the TreeIdentifier property is not supported"); }
        }

        /// <summary>
        /// Gets an item to add to the tree
        /// </summary>
        public Item Item 
        {
            get { return item; }
            set { throw new NotSupportedException("Setter is only to support XML serialization,"+ "Setting the Item property is not supported"); }
        }
        
        /// <summary>
        /// Check if the specified <see cref="AddItemRequest"/> is equal to the current object
        /// </summary>
        /// <param name="other">the <see cref="AddItemRequest"/> to compare to</param>
        /// <returns><c>true</c> if the specified <see cref="AddItemRequest"/> is equal to the current object; otherwise, <c>false</c></returns>
        public bool Equals(AddItemRequest other)
        {
            if (other == null)
            {
                return false;
            }
            // Equality is by value, delegated to TreeIdentifier and Item.
            return treeId.Equals(other.treeId) && item.Equals(other.item);
        }

        /// <inheritdoc cref="object.Equals(object)"/>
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
            // An exact type match is required; with the class sealed, this only rejects objects of
            // other types.
            if (obj.GetType() != typeof (AddItemRequest))
            {
                return false;
            }
            return Equals((AddItemRequest) obj);
        }

        /// <inheritdoc cref="object.GetHashCode"/>
        public override int GetHashCode()
        {
            unchecked
            {
                // The multiplier 397 mixes the two hashes so that swapping equal-hash parts gives
                // a different result. The unchecked block lets the product wrap on overflow
                // instead of throwing.
                return (treeId.GetHashCode()*397) ^ item.GetHashCode();
            }
        }

        /// <inheritdoc cref="IBACnetEncodable{T}.Encode(BACnetWriter)"/>
        public void Encode(BACnetWriter writer)
        {
            // The tree identifier goes first and unwrapped; only the item is enclosed in context
            // tag 0. Decode reads in the same order.
            treeId.Encode(writer);
            writer.WriteOpenCS(TagItem);
            item.Encode(writer);
            writer.WriteCloseCS(TagItem);
        }

        /// <inheritdoc cref="IBACnetEncodable{T}.Encode()"/>
        public byte[] Encode()
        {
            var w = new BACnetWriter();
            Encode(w);
            return w.ToArray();
        }

        /// <summary>
        /// Decodes <see cref="AddItemRequest"/> from the specified <paramref name="reader"/>.
        /// </summary>
        /// <param name="reader">the reader to decode from. Cannot be <c>null</c></param>
        /// <returns>decoded <see cref="AddItemRequest"/></returns>
        /// <exception cref="ArgumentNullException">Thrown when <paramref name="reader"/> is <c>null</c>.</exception>
        /// <exception cref="SerializationException">Thrown when failed to decode the message from <paramref name="reader"/> .</exception>
        public static AddItemRequest Decode(BACnetReader reader)
        {
            var treeId = TreeIdentifier.Decode(reader);
            reader.ReadOpenTag(TagItem);
            var item = Item.Decode(reader);
            reader.ReadCloseTag(TagItem);
            // Goes through the public constructor, so a decode that yields null parts throws
            // ArgumentNullException.
            return new AddItemRequest(treeId, item);
        }

        /// <summary>
        /// Decodes <see cref="AddItemRequest"/> from the specified <paramref name="payload"/>.
        /// </summary>
        /// <param name="payload">the payload to decode from. Cannot be <c>null</c></param>
        /// <returns>decoded <see cref="AddItemRequest"/></returns>
        /// <exception cref="ArgumentNullException">Thrown when <paramref name="payload"/> is <c>null</c>.</exception>
        /// <exception cref="SerializationException">Thrown when failed to decode the message from <paramref name="payload"/> .</exception>
        public static AddItemRequest Decode(byte[] payload)
        {
            var r = new BACnetReader(payload);
            return Decode(r);
        }

        /// <inheritdoc cref="IBACnetEncodable{T}.GetEncoder()"/>
        public IBACnetEncoder<AddItemRequest> GetEncoder()
        {
            return new Encoder();
        }

        /// <summary>
        /// Adapter that exposes the instance and static codec methods through the generic encoder
        /// interface.
        /// </summary>
        private class Encoder : BACnetEncoder<AddItemRequest>
        {
            public override void Encode(AddItemRequest data, BACnetWriter writer)
            {
                data.Encode(writer);
            }

            public override AddItemRequest Decode(BACnetReader reader)
            {
                return AddItemRequest.Decode(reader);
            }
        }
    }
}
