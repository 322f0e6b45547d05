using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.Navigation
{
   /// <summary>
   /// Reply to ItemsRequest.
   /// </summary>
   public class ItemsReply : IBACnetEncodable<ItemsReply>, IEquatable<ItemsReply>
   {
      #region Public Members

      /// <summary>
      /// The items reply contains the all <see cref="Item"/> objects requested.
      /// These objects are in the order requested in the request and any errors
      /// the <see cref="ReferenceError"/> are intersected in the replied items
      /// list as they were requested in the request. That is for every refence
      /// in the <see cref="ItemsRequest"/> our the replied list contains the 
      /// <see cref="Item"/> object or <see cref="ReferenceError"/> object
      /// </summary>
      public ReadOnlyCollection<DataOrError<Item, ReferenceError>> Items { get; private set; }

      /// <summary>
      /// Initializes a new instance of the <see cref="ItemsReply"/> class.
      /// </summary>
      /// <param name="items"></param>
      public ItemsReply(IList<DataOrError<Item, ReferenceError>> items)
      {
         // The list is wrapped, not copied, so later changes to the caller's list show through
         // Items. A null list throws here, from ReadOnlyCollection.
         this.Items = new ReadOnlyCollection<DataOrError<Item, ReferenceError>>(items);
      }

      #endregion

      #region IEquatable<ItemsReply> Members

      /// <summary>
      /// Properly check two <see cref="ItemsReply"/>  objects for equality.
      /// </summary>
      /// <param name="other">The other.</param>
      /// <returns></returns>
      public bool Equals(ItemsReply other)
      {
         // Entries are compared in order, so the same items in another order are not equal.
         return ((other != null) && EnumerableHelper.Equals(Items, other.Items));
      }

      /// <summary>
      /// Properly check two <see cref="ItemsReply"/> objects for equality.
      /// </summary>
      /// <param name="obj">The obj.</param>
      /// <returns></returns>
      public override bool Equals(object obj)
      {
         if (obj == null) return false;
         if (ReferenceEquals(this, obj)) return true;
         // An exact type match is required, so a derived reply never equals an ItemsReply.
         if (obj.GetType() != typeof(ItemsReply)) return false;
         return Equals((ItemsReply)obj);
      }

      /// <summary>
      /// Calculate the hash code for this class.
      /// </summary>
      /// <returns></returns>
      public override int GetHashCode()
      {
         // This hashes the entries in order, matching the ordered comparison in Equals.
         return EnumerableHelper.GetHashCode(Items);
      }

      #endregion


      #region IBACnetEncodable<ItemsReply> Members

      /// <summary>
      /// Gets the encoder.
      /// </summary>
      public IBACnetEncoder<ItemsReply> GetEncoder()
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
         // Entries are written back to back with no count and no enclosing tag, so the reply has
         // to fill the rest of the payload.
         foreach (DataOrError<Item, ReferenceError> item in Items)
         {
            item.Encode(writer);
         }
      }

      /// <summary>
      /// Decodes the specified payload.
      /// </summary>
      /// <param name="payload">The payload.</param>
      /// <returns></returns>
      public static ItemsReply Decode(byte[] payload)
      {
         return Decode(new BACnetReader(payload));
      }

      /// <summary>
      /// Decodes the specified data from the reader.
      /// </summary>
      /// <param name="reader">The reader.</param>
      /// <returns></returns>
      public static ItemsReply Decode(BACnetReader reader)
      {
         List<DataOrError<Item, ReferenceError>> items = new List<DataOrError<Item, ReferenceError>>();
         // Decoding runs to the end of the stream because nothing marks where the list stops. An
         // empty payload gives an empty reply, and trailing bytes of another kind are read as
         // entries.
         while (reader.EndOfStream == false)
         {
            items.Add(DataOrError<Item, ReferenceError>.Decode(reader));
         }
         return new ItemsReply(items);
      }
      #endregion

      #region private Members

      /// <summary>
      /// Helper class for the encoder.
      /// </summary>
      private class Encoder : BACnetEncoder<ItemsReply>
      {
         public override void Encode(ItemsReply data, BACnetWriter writer)
         {
            data.Encode(writer);
         }

         public override ItemsReply Decode(BACnetReader reader)
         {
            return ItemsReply.Decode(reader);
         }
      }

      #endregion
   }
}
