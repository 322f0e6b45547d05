/*
 * Carries the outcome of an attribute write: either a single status or a list of objects whose
 * writes failed, and only one of the two is sent. The public constructors keep the two apart: one
 * takes only a status, and the other takes a list and fixes the status to Success. The Encoder
 * picks the form by the list's count. Decode picks it by peeking at the next context tag: 4 means
 * a status, and anything else is read as the list wrapped in tag 1.
 */
using System;
using System.Collections.Generic;
using SolreTra.Garvevex.BACnet;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.ObjectInterface
{
  public class WriteAttributesReply : IBACnetEncodable<WriteAttributesReply>, IEquatable<WriteAttributesReply>
  {
    private readonly Status status;
    private readonly BACnetEncodableList<FailedWriteAttributesObject> failedWriteAttributesObjects;

    /// <summary>
    /// Private, so callers cannot pair a non-Success status with failed objects; a null list
    /// becomes empty, so Count and GetHashCode need no null check.
    /// </summary>
    private WriteAttributesReply(Status status, IList<FailedWriteAttributesObject> objects)
      {
        this.status = status;
        failedWriteAttributesObjects = objects == null
          ? new BACnetEncodableList<FailedWriteAttributesObject>()
          : new BACnetEncodableList<FailedWriteAttributesObject>(objects);
      }


      public WriteAttributesReply(Status status)
        : this(status, null)
      {
      }

      /// <summary>
      /// The status is set to Success even when failures are supplied; the failures live only in
      /// the list.
      /// </summary>
      public WriteAttributesReply(IList<FailedWriteAttributesObject> objects)
        : this(Status.Success, objects)
      {
      }

      public IBACnetEncoder<WriteAttributesReply> GetEncoder()
      {
        return Encoder.Instance;
      }

      public bool Equals(WriteAttributesReply other)
      {
        if (other == null)
        {
          return false;
        }

        if (ReferenceEquals(this, other))
        {
          return true;
        }

        return Equals(other.status, status) && Equals(other.failedWriteAttributesObjects, failedWriteAttributesObjects);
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

        return obj.GetType() == typeof(WriteAttributesReply) && Equals((WriteAttributesReply)obj);
      }

      public override int GetHashCode()
      {
        return (status.GetHashCode() * 397) ^ failedWriteAttributesObjects.GetHashCode();
      }

      public Status Status
      {
        get { return status; }
      }


      public BACnetEncodableList<FailedWriteAttributesObject> Objects
      {
        get { return failedWriteAttributesObjects; }
      }

      public sealed class Encoder : BACnetEncoder<WriteAttributesReply>
      {
        public static readonly WriteAttributesReply.Encoder Instance = new WriteAttributesReply.Encoder();

        private const int TagFailedObjectList = 1;
        private const int TagStatus = 4;

        public override void Encode(WriteAttributesReply data, BACnetWriter writer)
        {
          // An empty list sends only the status, so a reply built from an empty failure list
          // encodes as status Success, the same bytes as new WriteAttributesReply(Status.Success).
          // A non-empty list sends only the list, with no status.
          if (data.failedWriteAttributesObjects.Count == 0)
          {
            writer.WriteEnumCS(data.status, TagStatus);
          }
          else
          {
            writer.WriteOpenCS(TagFailedObjectList);
            data.failedWriteAttributesObjects.Encode(writer);
            writer.WriteCloseCS(TagFailedObjectList);
          }
        }

        public override WriteAttributesReply Decode(BACnetReader reader)
        {
          WriteAttributesReply result = null;
          // Any tag other than 4 is treated as the start of the failed-object list.
          if (reader.PeekAtTagNumberCS() == TagStatus)
          {
            var status = (Status) reader.ReadEnumCS(TagStatus);
            result = new WriteAttributesReply(status);
          }
          else
          {
            reader.ReadOpenTag(TagFailedObjectList);
            var objs = BACnetEncodableList<FailedWriteAttributesObject>.Decode(reader);
            reader.ReadCloseTag(TagFailedObjectList);
            // The list form always decodes with status Success, matching what the list constructor
            // sets.
            result = new WriteAttributesReply(objs);
          }
          return result;
        }
      }
    }
  
}
