using System;
using SolreTra.Garvevex.BACnet;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.Navigation
{
   /// <summary>
   /// Common error class to indicate that server encountered an error in
   /// processing a specific request or field in the request.
   /// </summary>
   public class ReferenceError : IEquatable<ReferenceError>, IBACnetEncodable<ReferenceError>
   {
      #region Construction

      private readonly string reference;
      private readonly Status status;

      /// <summary>
      /// Initialize the ReferenceError with default values.
      /// </summary>
      public ReferenceError() : this(string.Empty, 0) { }

      /// <summary>
      /// Initializes the reference error with the valid values.
      /// </summary>
      /// <param name="reference"></param>
      /// <param name="status"></param>
      public ReferenceError(string reference, Status status)
      {
         // An empty reference is allowed, and the parameterless constructor uses one together with
         // status 0.
         if (reference == null)
         {
            throw new ArgumentNullException("reference");
         }
         this.reference = reference;
         this.status = status;
      }
      #endregion

      #region Public Methods

      /// <summary>
      /// Gets the status.
      /// </summary>
      /// <value>
      /// The <see cref="Status"/>.
      /// </value>
      public Status Status { get { return status; } }

      /// <summary>
      /// Gets the reference.
      /// </summary>
      /// <value>
      /// The <see cref="System.String"/>
      /// </value>
      public string Reference { get { return reference; } }

      #endregion

      #region IEquatable<ReferenceError> Members

      /// <summary>
      /// Properly check two <see cref="ReferenceError"/>  objects for equality.
      /// </summary>
      /// <param name="obj">The other. </param>
      public bool Equals(ReferenceError obj)
      {
         if (obj == null) return false;
         if (ReferenceEquals(this, obj)) return true;
         // Equality compares the reference string and the status.
         return object.Equals(obj.Reference, this.Reference) &&
            object.Equals(obj.Status, this.Status);
      }
      #endregion

      #region Base class Overrides

      /// <summary>
      /// Properly check two <see cref="Object"/> objects for equality.
      /// </summary>
      /// <param name="obj">The obj. </param>
      public override bool Equals(object obj)
      {
         // A null argument or another type gives false. Derived types can still be equal because
         // is matches subclasses.
         if (!(obj is ReferenceError)) return false;
         return (Equals((ReferenceError)obj));
      }

      /// <summary>
      /// Gets a hash code consistent with <see cref="Equals(ReferenceError)"/>.
      /// </summary>
      public override int GetHashCode()
      {
         return Reference.GetHashCode() ^ Status.GetHashCode();
      }
      #endregion

      #region IBACnetEncodable<ReferenceError> Members

      /// <summary>
      /// Gets the encoder.
      /// </summary>
      public IBACnetEncoder<ReferenceError> GetEncoder()
      {
         return new Encoder();
      }
      #endregion

      #region IBACnetEncodable Members

      /// <summary>
      /// Encodes the specified writer.
      /// </summary>
      /// <param name="writer">The writer.</param>
      public void Encode(BACnetWriter writer)
      {
         // The status is written as an enum but read back with ReadEnum16AP, so only values that
         // fit the 16-bit read round-trip.
         writer.WriteStringAP(reference);
         writer.WriteEnumAP((int)status);
      }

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
      /// Decodes the specified payload.
      /// </summary>
      /// <param name="payload">The payload.</param>
      /// <returns></returns>
      public static ReferenceError Decode(byte[] payload)
      {
         return Decode(new BACnetReader(payload));
      }

      /// <summary>
      /// Decodes the specified data from the reader.
      /// </summary>
      /// <param name="reader">The reader.</param>
      /// <returns></returns>
      public static ReferenceError Decode(BACnetReader reader)
      {
         string reference = reader.ReadStringAP();
         // The cast is not checked, so an unknown code becomes an undefined Status value.
         Status status = (Status)reader.ReadEnum16AP();
         return new ReferenceError(reference, status);
      }
      #endregion

      /// <summary>
      /// Helper class for the encoder.
      /// </summary>
      private class Encoder : BACnetEncoder<ReferenceError>
      {
         public override void Encode(ReferenceError data, BACnetWriter writer)
         {
            data.Encode(writer);
         }

         public override ReferenceError Decode(BACnetReader reader)
         {
            return ReferenceError.Decode(reader);
         }
      }
   }
}
