/*
 * Builds the request that writes attributes on one or more objects, together with the user, role,
 * audit flag and optional signature, annotation, archive and customer text. The nested Encoder
 * first writes the user id, role and audit flag as application-tagged values. It then writes each
 * optional part under its own context tag, but only when that part has text, and finally the
 * object list wrapped in tag 8. Decode walks the same sequence, peeking at the next context tag to
 * decide whether each optional part is present, so the encode and decode orders must stay in step.
 * Equality and hashing cover every field, including the list.
 */
using System;
using System.Collections.Generic;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.ObjectInterface
{
  public class WriteAttributesRequest : IBACnetEncodable<WriteAttributesRequest>, IEquatable<WriteAttributesRequest>
  {
    private readonly string userId;
    private readonly uint role;
    private readonly bool audit;
    private readonly string signatureName;
    private readonly string signatureReason;
    private readonly string annotationText;
    private readonly string archiveName;
    private readonly string customerId;
    /// <summary>
    /// Never null: both constructors create a list even when none is given.
    /// </summary>
    private readonly BACnetEncodableList<WriteAttributesObject> objects;


    /// <summary>
    /// A null objects argument yields an empty list, which still encodes as an empty tag 8 block.
    /// </summary>
    public WriteAttributesRequest(string userId,
      uint role,
      bool generateAudit,
      string signatureName,
      string signatureReason,
      string annotation,
      string archiveName,
      string customerId,
      IList<WriteAttributesObject> objects)
    {
      this.userId = userId;
      this.role = role;
      audit = generateAudit;
      this.signatureName = signatureName;
      this.signatureReason = signatureReason;
      annotationText = annotation;
      this.archiveName = archiveName;
      this.customerId = customerId;
      this.objects = objects == null ? new BACnetEncodableList<WriteAttributesObject>() : new BACnetEncodableList<WriteAttributesObject>(objects);
    }

    /// <summary>
    /// Shortcut for writing to a single object: the FQR, BACoid and attributes are wrapped into one
    /// WriteAttributesObject.
    /// </summary>
    public WriteAttributesRequest(
      string userId,
      uint role,
      bool generateAudit,
      string signatureName,
      string signatureReason,
      string annotation,
      string archiveName, 
      string customerId,
      string objFQR,
      uint objBACoid,
      IList<AttributeValuePriorityTriple> attrs)
    {
      this.userId = userId;
      this.role = role;
      audit = generateAudit;
      this.signatureName = signatureName;
      this.signatureReason = signatureReason;
      annotationText = annotation;
      this.archiveName = archiveName;
      this.customerId = customerId;
      var temp = new WriteAttributesObject(objFQR, objBACoid, attrs);
      var objList = new List<WriteAttributesObject> {temp};
      // When attrs is null, the list stays empty and the built object is dropped, so the request
      // carries no object entry at all rather than one object with no attributes.
      objects = attrs == null ? new BACnetEncodableList<WriteAttributesObject>() : new BACnetEncodableList<WriteAttributesObject>(objList);
    }

    public IBACnetEncoder<WriteAttributesRequest> GetEncoder()
    {
      return Encoder.Instance;
    }

    public string UserId
    {
      get { return userId; }
    }

    public uint UserRole
    {
      get { return role;}
    }

    public bool Audit
    {
      get { return audit; }
    }

    public string SignatureName
    {
      get { return signatureName; }
    }

    public string SignatureReason
    {
      get { return signatureReason; }
    }

    public string AnnotationText
    {
      get { return annotationText; }
    }

    public string ArchiveName
    {
      get { return archiveName; }
    }

    public string CustomerId
    {
      get { return customerId; }
    }

    public BACnetEncodableList<WriteAttributesObject> Objects
    {
      get { return objects; }
    }
    public bool Equals(WriteAttributesRequest other)
    {
      if (other == null)
      {
        return false;
      }

      if (ReferenceEquals(this, other))
      {
        return true;
      }

      // Null and empty strings are not equal here. Decode turns every absent optional part into an
      // empty string, so a request built with a null annotation does not equal its own decoded
      // copy.
      return Equals(other.userId, userId) &&
             other.role == role &&
             other.audit.Equals(audit) &&
             Equals(other.signatureName, signatureName) &&
             Equals(other.signatureReason, signatureReason) &&
             Equals(other.annotationText, annotationText) &&
             Equals(other.archiveName, archiveName) &&
             Equals(other.customerId, customerId) &&
             Equals(other.objects, objects);
    }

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

      return obj.GetType() == typeof(WriteAttributesRequest) && Equals((WriteAttributesRequest)obj);
    }

    /// <summary>
    /// Same 397 multiply-and-XOR fold, with null strings adding 0; objects needs no null check
    /// because the constructors always set it.
    /// </summary>
    public override int GetHashCode()
    {
      unchecked
      {
        var result = (userId != null ? userId.GetHashCode() : 0);

        result = (result*397) ^ role.GetHashCode();
        result = (result*397) ^ audit.GetHashCode();
        result = (result*397) ^ (signatureName != null ? signatureName.GetHashCode() : 0);
        result = (result*397) ^ (signatureReason != null ? signatureReason.GetHashCode() : 0);
        result = (result*397) ^ (annotationText != null ? annotationText.GetHashCode() : 0);
        result = (result*397) ^ (archiveName != null ? archiveName.GetHashCode() : 0);
        result = (result*397) ^ (customerId != null ? customerId.GetHashCode() : 0);
        result = (result*397) ^ objects.GetHashCode();

        return result;
      }
    }

    public sealed class Encoder : BACnetEncoder<WriteAttributesRequest>
    {
      public static readonly WriteAttributesRequest.Encoder Instance = new WriteAttributesRequest.Encoder();

      /// <summary>
      /// Context tag numbers shared with the decoder: 4, 5, 6 and 9 mark optional parts and 8 marks
      /// the required object list.
      /// </summary>
      private const int TagSignature = 4;
      private const int TagAnnotationText = 5;
      private const int TagArchiveName = 6;
      private const int TagObjectList = 8;
      private const int TagCustomerId = 9;

      public override void Encode(WriteAttributesRequest data, BACnetWriter writer)
      {
        writer.WriteStringAP(data.userId);
        // The role is held as a uint but goes on the wire as an enumerated value, and Decode reads
        // it back with ReadEnumAP.
        writer.WriteEnumAP(data.role);
        writer.WriteBooleanAP(data.audit);

        // The signature block is written when either the name or the reason has text, and both
        // strings then go inside tag 4. A name "X" with an empty reason decodes as "X" and "".
        if (!string.IsNullOrEmpty(data.signatureName) || !string.IsNullOrEmpty(data.signatureReason))
        {
          writer.WriteOpenCS(TagSignature);
          writer.WriteStringAP(data.signatureName);
          writer.WriteStringAP(data.signatureReason);
          writer.WriteCloseCS(TagSignature);
        }

        // Null or empty text is simply left out; on decode the missing part becomes an empty
        // string.
        if (!string.IsNullOrEmpty(data.annotationText))
        {
          writer.WriteStringCS(data.annotationText, TagAnnotationText);
        }

        if (!string.IsNullOrEmpty(data.archiveName))
        {
          writer.WriteStringCS(data.archiveName, TagArchiveName);
        }

        // The customer id (tag 9) comes before the object list (tag 8), so the tags are not in
        // ascending order; Decode checks for tag 9 before opening tag 8 to match.
        if (!string.IsNullOrEmpty(data.customerId))
        {
          writer.WriteStringCS(data.customerId, TagCustomerId);
        }
        
        writer.WriteOpenCS(TagObjectList);
        data.objects.Encode(writer);
        writer.WriteCloseCS(TagObjectList);
      }

      public override WriteAttributesRequest Decode(BACnetReader reader)
      {
        // Defaults for optional parts that are not present in the bytes.
        string signatureName = string.Empty;
        string signatureReason = string.Empty;
        string annotationText = string.Empty;
        string archiveName = string.Empty;
        string customerId = string.Empty;

        var userId = reader.ReadStringAP();
        var user = reader.ReadEnumAP();
        var audit = reader.ReadBooleanAP();

        // The peeks follow the exact order that Encode writes in. A part that arrives out of order
        // fails its own check and is left for a later read.
        if (reader.PeekAtTagNumberCS() == TagSignature)
        {
          reader.ReadOpenTag(TagSignature);
          signatureName = reader.ReadStringAP();
          signatureReason = reader.ReadStringAP();
          reader.ReadCloseTag(TagSignature);
        }

        if (reader.PeekAtTagNumberCS() == TagAnnotationText)
        {
          annotationText = reader.ReadStringCS(TagAnnotationText);
        }

        if (reader.PeekAtTagNumberCS() == TagArchiveName)
        {
          archiveName = reader.ReadStringCS(TagArchiveName);
        }

        if (reader.PeekAtTagNumberCS() == TagCustomerId)
        {
          customerId = reader.ReadStringCS(TagCustomerId);
        }

        // The object list is required; it is read between opening and closing tag 8, after all
        // optional parts.
        reader.ReadOpenTag(TagObjectList);
        BACnetEncodableList<WriteAttributesObject> objects = BACnetEncodableList<WriteAttributesObject>.Decode(reader);
        reader.ReadCloseTag(TagObjectList);
        return new WriteAttributesRequest(userId, user, audit, signatureName, signatureReason, annotationText, archiveName, customerId, objects);
      }
    }
  }
}
