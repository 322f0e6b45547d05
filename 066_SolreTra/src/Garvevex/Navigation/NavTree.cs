using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using SolreTra.Garvevex.BACnet;
using System.Xml.Serialization;

namespace SolreTra.Garvevex.Navigation
{
   /// <summary>
   /// NavTree represents the BACnet object navigation
   /// hierarchy and information information contained 
   /// in that hierarchy.
   /// </summary>
   /// <remarks>
   /// see ASHRAE 135 clause 24 for more information about navigation
   /// </remarks>
   public class NavTree : IEquatable<NavTree>,
                                        IBACnetEncodable<NavTree>
   {
      #region Contructors


      /// <summary>
      /// Creates a nav tree with the specified identifier and list of items.
      /// </summary>
      /// <param name="items">The tree nav items.</param>
      /// <param name="id">The tree ID.</param>
      public NavTree(TreeIdentifier id, IList<Item> items)
      {
         // The identifier is encoded and hashed unconditionally, so it must not be null. A null
         // items list is accepted and becomes an empty tree.
         if (id == null) { throw new ArgumentNullException("id"); }
         this.identifier = id;
         // Collection wraps the caller's list without copying it, so later changes to that list
         // show through this tree.
         this.items = items == null
             ? new Collection<Item>(new Item[0])
             : new Collection<Item>(items);
      }

      /// <summary>
      /// Used only for Xml serialization and deserialization
      /// </summary>
      private NavTree()
      {
      }
      #endregion

      #region Public Methods

      /// <summary>
      /// Gets the tree identifier.
      /// </summary>
      /// <value>
      /// The <see cref="TreeIdentifier"/>.
      /// </value>
      public TreeIdentifier Identifier
      {
         get { return identifier; }
         // This setter exists only so that XmlSerializer will accept the property. Any assignment
         // throws, including one made while deserializing.
         set { throw new NotSupportedException("Setter is only to support XML serialization,Setting the TreeIdentifier property is not supported"); }
      }

      /// <summary>
      /// Gets the nav items.
      /// </summary>
      /// <value>
      /// The <see cref="Item"/>.
      /// </value>
      [XmlIgnore()]
      public ReadOnlyCollection<Item> Items
      {
         // A new read-only wrapper is returned on every call. Callers cannot change the items
         // through it, although it reflects the live collection.
         get { return new ReadOnlyCollection<Item>(items); }
      }

      /// <summary>
      /// Gets the serializable nav items.
      /// </summary>
      /// <value>
      /// The <see cref="Item"/>.
      /// </value>
      [XmlElement(ElementName = "Items")]
      public Collection<Item> SerializableItems
      {
         get { return items; }
         // Reading returns the mutable backing collection, which lets XmlSerializer fill it in
         // place. Assigning throws.
         set { throw new NotSupportedException("Setter is only to support XML serialization,Setting the SerializableItems property is not supported"); }
      }
      #endregion

      #region IEquatable<NavTree> Members

      /// <summary>
      /// Properly check two <see cref="NavTree"/>  objects for equality.
      /// </summary>
      /// <param name="obj">The other.</param>
      /// <returns></returns>
      public bool Equals(NavTree obj)
      {
         if (obj == null) return false;
         if (ReferenceEquals(this, obj)) return true;
         // Items are compared in order.
         return obj.identifier.Equals(identifier) &&
                EnumerableHelper.Equals(obj.items, this.items);
      }

      /// <summary>
      /// Properly check two <see cref="NavTree"/> objects for equality.
      /// </summary>
      /// <param name="obj">The obj.</param>
      /// <returns></returns>
      public override bool Equals(object obj)
      {
         if (obj == null) return false;
         if (ReferenceEquals(this, obj)) return true;
         if (obj.GetType() != typeof(NavTree)) return false;
         return Equals((NavTree)obj);
      }

      /// <summary>
      /// Calculate the hash code for this class.
      /// </summary>
      /// <returns></returns>
      public override int GetHashCode()
      {
         // The item count is hashed rather than the collection object, so trees that are Equal
         // hash the same.
         return (identifier.GetHashCode() * 397) ^
                items.Count;
      }

      #endregion

      #region IBACnetEncodable<NavTree> Members

      /// <summary>
      /// Gets the encoder.
      /// </summary>
      public IBACnetEncoder<NavTree> GetEncoder()
      {
         return new Encoder();
      }
      #endregion

      #region IBACnetEncodable Members

      /// <summary>
      /// Encodes this instance and returns the data.
      /// </summary>
      public byte[] Encode()
      {
         var writer = new BACnetWriter();
         Encode(writer);
         return writer.ToArray();
      }

      /// <summary>
      /// Encodes the specified writer.
      /// </summary>
      /// <param name="writer">The writer.</param>
      public void Encode(BACnetWriter writer)
      {
         // The identifier comes first and is untagged, followed by each item wrapped in tag 0. An
         // empty tree is just the identifier.
         identifier.Encode(writer);

         foreach (Item item in items)
         {
            writer.WriteOpenCS(TagItem);
            item.Encode(writer);
            writer.WriteCloseCS(TagItem);
         }
      }

      /// <summary>
      /// Decodes the specified payload.
      /// </summary>
      /// <param name="payload">The payload.</param>
      /// <returns></returns>
      public static NavTree Decode(byte[] payload)
      {
         return Decode(new BACnetReader(payload));
      }

      /// <summary>
      /// Decodes the specified data from the reader.
      /// </summary>
      /// <param name="reader">The reader.</param>
      /// <returns></returns>
      public static NavTree Decode(BACnetReader reader)
      {
         TreeIdentifier id = TreeIdentifier.Decode(reader);
         List<Item> items = new List<Item>();

         // Decoding stops at the first element that is not an opening tag 0, so trailing data
         // after the items is left in the reader.
         while (reader.PeekForOpenCS(TagItem))
         {
            reader.ReadOpenTag(TagItem);
            Item item = Item.Decode(reader);
            items.Add(item);
            reader.ReadCloseTag(TagItem);
         }
         return new NavTree(id, items);
      }
      #endregion

      #region private Members

      private const byte TagItem = 0;
      private readonly TreeIdentifier identifier;
      private readonly Collection<Item> items;

      /// <summary>
      /// Helper class for the encoder.
      /// </summary>
      private class Encoder : BACnetEncoder<NavTree>
      {
         public override void Encode(NavTree data, BACnetWriter writer)
         {
            data.Encode(writer);
         }

         public override NavTree Decode(BACnetReader reader)
         {
            return NavTree.Decode(reader);
         }
      }
      #endregion
   }

}
