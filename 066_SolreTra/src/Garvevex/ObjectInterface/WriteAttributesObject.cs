/*
 * Describes one target of an attribute write: the object, named either by a string FQR or by a
 * numeric BACoid, plus a list of AttributeValuePriorityTriple entries. The nested Encoder writes
 * exactly one of the two identifiers as a context-tagged choice, then the list between opening and
 * closing tag 7. Decode accepts either choice and leaves the other identifier at its default.
 * Instances are the list items inside write requests.
 */
using System;
using System.Collections.Generic;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.ObjectInterface
{
  public class WriteAttributesObject : IBACnetEncodable<WriteAttributesObject>, IEquatable<WriteAttributesObject>
  {
    private readonly string objFQR;
    private readonly uint objBACoid;
    private readonly BACnetEncodableList<AttributeValuePriorityTriple> attributes;

    public string ObjectFQR
    {
      get { return objFQR; }
    }

    public uint ObjectBACoid
    {
      get { return objBACoid; }
    }

    public BACnetEncodableList<AttributeValuePriorityTriple> Attributes
    {
      get { return attributes; }
    }

    /// <summary>
    /// Gives an empty FQR, id 0 and an empty attribute list.
    /// </summary>
    public WriteAttributesObject() : this("", 0, null)
    {
    }

    public WriteAttributesObject(string objFQR, uint objBACoid, IList<AttributeValuePriorityTriple> attrs)
    {
      this.objFQR = objFQR;
      this.objBACoid = objBACoid;

      // A null attrs becomes an empty list, so attributes is never null and Encode and GetHashCode
      // can use it without checks.
      attributes = attrs == null ? new BACnetEncodableList<AttributeValuePriorityTriple>() : new BACnetEncodableList<AttributeValuePriorityTriple>(attrs);
    }

    public bool Equals(WriteAttributesObject wao)
    {
      if (wao == null)
      {
        return false;
      }

      if (ReferenceEquals(this, wao))
      {
        return true;
      }

      return Equals(wao.objFQR, objFQR) &&
             wao.objBACoid == objBACoid &&
             Equals(wao.attributes, attributes);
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

      return obj.GetType() == typeof(WriteAttributesObject) && Equals((WriteAttributesObject)obj);
    }

    public override int GetHashCode()
    {
      unchecked
      {
        return ((((objFQR != null ? objFQR.GetHashCode() : 0)*397)^objBACoid.GetHashCode())*397)^attributes.GetHashCode();
      }
    }

    public IBACnetEncoder<WriteAttributesObject> GetEncoder()
    {
      return Encoder.Instance;
    }

    public sealed class Encoder : BACnetEncoder<WriteAttributesObject>
    {
      public static readonly WriteAttributesObject.Encoder Instance = new WriteAttributesObject.Encoder();

      private const int TagObjectFQR = 0;
      private const int TagObjectBACoid = 1;
      private const int TagAttributesList = 7;

      public override WriteAttributesObject Decode(BACnetReader reader)
      {
        var objIdentifier = string.Empty;
        uint objBacoid = 0;

        // Peeks without consuming, so the matching typed read can take the tag itself; any tag
        // other than 0 or 1 fails the decode with a BACnetException.
        var tag = reader.PeekAtTagNumberCS();
        if (tag == TagObjectFQR)
        {
          objIdentifier = reader.ReadStringCS(TagObjectFQR);
        }
        else if (tag == TagObjectBACoid)
        {
          objBacoid = reader.ReadUnsignedCS(TagObjectBACoid);
        }
        else
        {
          throw new BACnetException("A choice of tags is expected", reader.BaseStream);
        }

        // The attribute list must follow the identifier directly, wrapped in opening and closing
        // tag 7.
        reader.ReadOpenTag(TagAttributesList);
        var triples = BACnetEncodableList<AttributeValuePriorityTriple>.Decode(reader);
        reader.ReadCloseTag(TagAttributesList);

        return new WriteAttributesObject(objIdentifier, objBacoid, triples);
      }


      public override void Encode(WriteAttributesObject data, BACnetWriter writer)
      {
        // A non-empty FQR wins. An object built with FQR "X" and id 5 sends only "X", so after a
        // round trip its id reads back as 0. An empty or null FQR sends the id instead, and the
        // decoded FQR is then an empty string.
        if (!string.IsNullOrEmpty(data.objFQR))
        {
          writer.WriteStringCS(data.objFQR, TagObjectFQR);
        }
        else
        {
          writer.WriteUnsignedCS(data.objBACoid, TagObjectBACoid);
        }

        writer.WriteOpenCS(TagAttributesList);
        data.attributes.Encode(writer);
        writer.WriteCloseCS(TagAttributesList);

      }
    }
  }
}
