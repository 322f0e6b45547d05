namespace SolreTra.Garvevex.DataAccess.DataSourceAddressResolution
{
   /// <summary>
   /// Defines a reference to a FacilitySmartNAE.
   /// </summary>
   public class PartiallyQualifiedReference : DataReference
   {
      /// <summary>
      /// Initializes a new instance of the <see cref="PartiallyQualifiedReference" /> class.
      /// </summary>
      /// <param name="reference">The reference.</param>
      public PartiallyQualifiedReference(string reference)
      {
         // The string is stored as given, with no parsing or validation.
         this.Reference = reference;
      }

      /// <summary>
      /// Gets or sets the reference.
      /// </summary>
      /// <value>
      /// The reference.
      /// </value>
      public string Reference { get; set; }

      /// <summary>
      /// Returns a <see cref="System.String" /> that represents this instance.
      /// </summary>
      /// <returns>
      /// A <see cref="System.String" /> that represents this instance.
      /// </returns>
      public override string ToString()
      {
         return this.Reference;
      }

      /// <summary>
      /// Indicates whether the current object is equal to another object of the same type.
      /// </summary>
      /// <param name="obj">An object to compare with this object.</param>
      /// <returns>
      /// true if the current object is equal to the <paramref name="obj" /> parameter; otherwise, false.
      /// </returns>
      public override bool Equals(object obj)
      {
         if (obj == null)
         {
            return false;
         }
         if (GetType() != obj.GetType())
         {
            return false;
         }
         PartiallyQualifiedReference compareTo = (PartiallyQualifiedReference)obj;

         // The comparison is ordinal and case-sensitive. This instance's Reference must not be
         // null, or the call throws. A null Reference on the other object just gives false.
         return Reference.Equals(compareTo.Reference);
      }

      /// <summary>
      /// Returns a hash code for this instance.
      /// </summary>
      /// <returns>
      /// A hash code for this instance, suitable for use in hashing algorithms and data structures like a hash table.
      /// </returns>
      public override int GetHashCode()
      {
         // This must stay on the same string as Equals. A null Reference throws here as well.
         return this.Reference.GetHashCode();
      }
   }
}
