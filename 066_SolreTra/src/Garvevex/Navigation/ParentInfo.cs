using System;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.Navigation
{
   /// <summary>
   /// Intermediate class to support ParentInfo of Item
   /// </summary>
   public class ParentInfo : IBACnetEncodable<ParentInfo>, IEquatable<ParentInfo>
   {
      #region Construction
      /// <summary>
      /// Initializes a new instance of the <see cref="ParentInfo"/> class.
      /// </summary>
      public ParentInfo(Boolean isParentExtensions, Boolean isParentInternals, Boolean isParentOthers)
      {
         // The three flags are fixed after construction. The parameterless constructor leaves all
         // of them false.
         this.isParentExtensions = isParentExtensions;
         this.isParentInternals = isParentInternals;
         this.isParentOthers = isParentOthers;
      }

      /// <summary>
      /// Used only for Xml serialization and deserialization
      /// </summary>
      private ParentInfo()
      {
      }
      #endregion

      #region IBACnetEncodable Overrides

      /// <summary>
      /// Encodes this instance and returns the data.
      /// </summary>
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
         // Wire order is extensions, internals, then others, as three application-tagged booleans.
         // Decode must read them in this same order.
         writer.WriteBooleanAP(isParentExtensions);
         writer.WriteBooleanAP(isParentInternals);
         writer.WriteBooleanAP(isParentOthers);
      }

      /// <summary>
      /// Decodes the specified payload.
      /// </summary>
      public static ParentInfo Decode(Byte[] payload)
      {
         return Decode(new BACnetReader(payload));
      }

      /// <summary>
      /// Decodes the specified data from the reader.
      /// </summary>
      /// <param name="reader">The reader.</param>
      public static ParentInfo Decode(BACnetReader reader)
      {
         Boolean isParentExtensions = reader.ReadBooleanAP();
         Boolean isParentInternals = reader.ReadBooleanAP();
         Boolean isParentOthers = reader.ReadBooleanAP();
         return new ParentInfo(isParentExtensions, isParentInternals, isParentOthers);
      }
      #endregion

      #region IBACnetEncodable<ParentInfo> Members

      /// <summary>
      /// Gets the encoder.
      /// </summary>
      public IBACnetEncoder<ParentInfo> GetEncoder()
      {
         return new Encoder();
      }
      #endregion

      /// <summary>
      /// Helper class for the encoder.
      /// </summary>
      private class Encoder : BACnetEncoder<ParentInfo>
      {
         public override void Encode(ParentInfo data, BACnetWriter writer)
         {
            data.Encode(writer);
         }

         public override ParentInfo Decode(BACnetReader reader)
         {
            return ParentInfo.Decode(reader);
         }
      }

      #region IEquatable<ParentInfo> Members
      /// <summary>
      /// Properly check two <see cref="ParentInfo"/>  objects for equality.
      /// </summary>
      public Boolean Equals(ParentInfo other)
      {
         if (other == null) { return false; }
         // This checks for the same instance. The operator is not overloaded here, so it compares
         // references.
         if (other == this) { return true; }
         // Equality uses all three flags, so two flag sets are equal only when every flag matches.
         return this.IsParentOfOthers == other.IsParentOfOthers &&
                this.IsParentOfExtensions == other.IsParentOfExtensions &&
                this.IsParentOfInternals == other.IsParentOfInternals;
      }

      public override bool Equals(object obj)
      {
         if (obj == null) return false;
         if (ReferenceEquals(this, obj)) { return true; }
         if (obj.GetType() != typeof(ParentInfo)) { return false; }
         return Equals((ParentInfo)obj);
      }

      /// <summary>
      /// The factor 397 mixes the flags. For example, true,false,false and false,false,true give
      /// different values.
      /// </summary>
      public override int GetHashCode()
      {
         // Use the hash code for each member, and xor all bits together
         return (((isParentExtensions.GetHashCode()) * 397 ^
                  (isParentInternals.GetHashCode())) * 397 ^
                  (isParentOthers.GetHashCode()));
      }
      #endregion

      #region Public Properties
      /// <summary>
      /// Gets value indicating whether Item has parent of extension.
      /// </summary>
      /// <value>
      /// If parent of extension then true, else false.
      /// </value>
      public Boolean IsParentOfExtensions
      {
         get
         {
            return this.isParentExtensions;
         }
         // These setters exist only so that XmlSerializer will accept the properties. Any
         // assignment throws.
         set { throw new NotSupportedException("Setter is only to support XML serialization,Setting the IsParentOfExtensions property is not supported"); }
      }

      /// <summary>
      /// Gets value indicating whether Item has parent of internal.
      /// </summary>
      /// <value>
      /// If parent of internal then true, else false.
      /// </value>
      public Boolean IsParentOfInternals
      {
         get
         {
            return this.isParentInternals;
         }
         set { throw new NotSupportedException("Setter is only to support XML serialization,Setting the IsParentOfInternals property is not supported"); }
      }

      /// <summary>
      /// Gets value indicating whether Item has parent of others.
      /// </summary>
      /// <value>
      /// If parent of others then true, else false.
      /// </value>
      public Boolean IsParentOfOthers
      {
         get
         {
            return this.isParentOthers;
         }
         set { throw new NotSupportedException("Setter is only to support XML serialization,Setting the IsParentOfOthers property is not supported"); }
      }

      /// <summary>
      /// Check if the item has any parent.
      /// </summary>
      /// <returns></returns>
      public Boolean IsParent()
      {
         // An item counts as a parent if any one of the three flags is set.
         return this.isParentExtensions || this.isParentInternals || this.isParentOthers;
      }
      #endregion

      #region private Members
      private readonly Boolean isParentExtensions;
      private readonly Boolean isParentInternals;
      private readonly Boolean isParentOthers;
      #endregion
   }
}
