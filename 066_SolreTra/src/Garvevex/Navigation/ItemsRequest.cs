using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.Navigation
{
   /// <summary>
   /// ItemRequest class to encapsulate a data request.
   /// </summary>
   public class ItemsRequest : IBACnetEncodable<ItemsRequest>, IEquatable<ItemsRequest>
   {
      #region private Construction

      /// <summary>
      /// ItemRequest class to create data request to retrieve specific BACnet
      /// object information or BACnet properties and its values.
      /// </summary>
      public ItemsRequest(IList<String> references, Depth depth, IList<AttributeIdValuePair> filters)
      {
         if (references == null)
         {
            // Only the lists themselves are checked, so a null or duplicate reference inside the
            // list is passed through unchanged.
            throw new ArgumentNullException("references", "Invalid reference");
         }
         else if (filters == null)
         {
            throw new ArgumentNullException("filters");
         }
         // The lists are wrapped, not copied, so later changes to the caller's lists show through
         // this request.
         this.references = new ReadOnlyCollection<string>(references);
         this.depth = depth;
         this.filters = new ReadOnlyCollection<AttributeIdValuePair>(filters);
      }

      /// <summary>
      /// Initializes a new instance of the <see cref="ItemsRequest"/> class.
      /// </summary>
      public ItemsRequest(IList<String> references, IList<AttributeIdValuePair> filters)
          : this(references, Depth.One, filters)
      {
      }

      /// <summary>
      /// Item request class constructor with a list of references in a request, default
      /// depth is one level, and there is no filter.
      /// </summary>
      public ItemsRequest(IList<String> references)
          : this(references, new List<AttributeIdValuePair>())
      {
      }

      /// <summary>
      /// Item request class constructor with a single reference in a request, and
      /// default filter values. The navigation depth specifies the number of levels
      /// needed to retrieve from the top level.
      /// </summary>
      public ItemsRequest(string reference, Depth depth, IList<AttributeIdValuePair> filters)
          : this(new string[] { reference }, depth, filters)
      {
      }

      /// <summary>
      /// Item request class constructor with a single reference in a request and
      /// specified navigation depth. There is no default filter. The navigation depth
      /// specifies the number of levels needed to retrieve from the top level.
      /// </summary>
      public ItemsRequest(string reference, Depth depth)
          : this(new string[] { reference }, depth, new AttributeIdValuePair[] { })
      {
      }

      #endregion

      #region IBACnetEncodable<ItemsRequest> Members

      /// <summary>
      /// Gets the encoder.
      /// </summary>
      public IBACnetEncoder<ItemsRequest> GetEncoder()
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
         // Wire order is the reference list in tag 0, then the depth, then each filter in its own
         // tag 3. Decode reads them in the same order.
         writer.WriteOpenCS(TagFqrList);
         foreach (string str in references)
         {
            writer.WriteStringAP(str);
         }
         writer.WriteCloseCS(TagFqrList);
         // Depth is written untagged between the list and the filters, so it always has to be
         // present.
         writer.WriteEnumAP(depth);

         foreach (AttributeIdValuePair avp in filters)
         {
            writer.WriteOpenCS(TagAttributeIdValuePair);
            avp.Encode(writer);
            writer.WriteCloseCS(TagAttributeIdValuePair);
         }
      }

      /// <summary>
      /// Decodes the specified payload.
      /// </summary>
      /// <param name="payload">The payload.</param>
      /// <returns></returns>
      public static ItemsRequest Decode(byte[] payload)
      {
         return Decode(new BACnetReader(payload));
      }

      /// <summary>
      /// Decodes the specified data from the reader.
      /// </summary>
      /// <param name="reader">The reader.</param>
      /// <returns></returns>
      public static ItemsRequest Decode(BACnetReader reader)
      {
         List<string> reference = new List<string>();
         reader.ReadOpenTag(TagFqrList);
         // The loop stops at the closing tag 0, so an empty reference list encodes and decodes as
         // an empty list.
         while (!reader.PeekForCloseCS(TagFqrList))
         {
            reference.Add(reader.ReadStringAP());
         }
         reader.ReadCloseTag(TagFqrList);

         // The enum value is cast without a range check, so an unknown number becomes an undefined
         // Depth value.
         Depth depth = (Depth)(int)reader.ReadEnumAP();

         List<AttributeIdValuePair> filters = new List<AttributeIdValuePair>();
         // Filters are optional. Decoding stops at the first element that is not an opening tag 3,
         // and anything after that is left unread in the reader.
         while (reader.PeekForOpenCS(TagAttributeIdValuePair))
         {
            reader.ReadOpenTag(TagAttributeIdValuePair);
            AttributeIdValuePair filter = AttributeIdValuePair.Decode(reader);
            filters.Add(filter);
            reader.ReadCloseTag(TagAttributeIdValuePair);
         }
         return new ItemsRequest(reference, depth, filters);
      }

      #endregion

      #region IEquatable<ItemsRequest> Members

      /// <summary>
      /// Properly check two <see cref="ItemsRequest"/>  objects for equality.
      /// </summary>
      /// <param name="obj">The other.</param>
      /// <returns></returns>
      public bool Equals(ItemsRequest obj)
      {
         if (obj == null) return false;
         if (ReferenceEquals(this, obj)) return true;
         // The reference lists and the filter lists are compared in order.
         return Depth == obj.Depth &&
                EnumerableHelper.Equals(obj.References, this.References) &&
                EnumerableHelper.Equals(obj.Filters, this.Filters);
      }

      /// <summary>
      /// Properly check two <see cref="ItemsRequest"/> objects for equality.
      /// </summary>
      /// <param name="obj">The obj.</param>
      /// <returns></returns>
      public override bool Equals(object obj)
      {
         if (obj == null) return false;
         if (ReferenceEquals(this, obj)) return true;
         if (obj.GetType() != typeof(ItemsRequest)) return false;
         return Equals((ItemsRequest)obj);
      }

      /// <summary>
      /// Calculate the hash code for this class.
      /// </summary>
      /// <returns></returns>
      public override int GetHashCode()
      {
         // The reference strings are hashed in order along with the filter count and the depth,
         // so requests that are Equal hash the same.
         unchecked
         {
            return ((EnumerableHelper.GetHashCode(references) * 397) ^ filters.Count) * 397 ^ depth.GetHashCode();
         }
      }

      #endregion

      #region Members
      /// <summary>
      /// These tag numbers are part of the wire format and must match the peer.
      /// </summary>
      private const byte TagFqrList = 0;
      private const byte TagAttributeIdValuePair = 3;

      private readonly ReadOnlyCollection<String> references;
      private readonly ReadOnlyCollection<AttributeIdValuePair> filters;
      private readonly Depth depth;

      /// <summary>
      /// Gets the reference list.
      /// </summary>
      public ReadOnlyCollection<String> References
      {
         get { return references; }
      }

      /// <summary>
      /// Gets the depth associated with nav tree query.
      /// </summary>
      /// <value>
      /// The <see cref="Garvevex.Navigation.Depth" />, depth level for navigation items list
      /// query, only applicable for queries on BACnet computer or multistate value objects.
      /// Depth zero query all navigation levels under it.
      /// </value>
      public Depth Depth
      {
         get { return depth; }
      }

      /// <summary>
      /// Gets the <see cref="AttributeIdValuePair"/>.
      /// </summary>
      public ReadOnlyCollection<AttributeIdValuePair> Filters
      {
         get { return filters; }
      }

      /// <summary>
      /// Helper class for the encoder.
      /// </summary>
      private class Encoder : BACnetEncoder<ItemsRequest>
      {
         public override void Encode(ItemsRequest data, BACnetWriter writer)
         {
            data.Encode(writer);
         }

         public override ItemsRequest Decode(BACnetReader reader)
         {
            return ItemsRequest.Decode(reader);
         }
      }

      #endregion
   }
}
