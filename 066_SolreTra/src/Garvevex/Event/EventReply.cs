/*
 * Wraps a status as a reply payload, written as one application-tagged enumeration and compared by
 * status. Two shared instances cover the common success and failure cases. Every Encode and Decode
 * overload goes through a single private Encoder instance.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using SolreTra.Garvevex.BACnet;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.Event
{
    public class EventReply : IBACnetEncodable<EventReply>, IEquatable<EventReply>
    {
        /// <summary>
        /// Success carries NoError and Failure carries InvalidData; the status cannot change after
        /// construction, so these instances can be shared.
        /// </summary>
        public static readonly EventReply Success = new EventReply(Status.NoError);
        public static readonly EventReply Failure = new EventReply(Status.InvalidData);

        private readonly Status status;

        public EventReply(Status status)
        {
            this.status = status;
        }

        public Status Status
        {
            get { return status; }
        }

        public IBACnetEncoder<EventReply> GetEncoder()
        {
            return Encoder.Instance;
        }

        public byte[] Encode()
        {
            return Encoder.Instance.Encode(this);
        }

        [SuppressMessage("Microsoft.Naming", "CA1716:IdentifiersShouldNotMatchKeywords", MessageId = "writer")]
        public void Encode(BACnetWriter writer)
        {
            Encoder.Instance.Encode(this, writer);
        }

        [SuppressMessage("Microsoft.Naming", "CA1716:IdentifiersShouldNotMatchKeywords", MessageId = "reader")]
        [SuppressMessage("Microsoft.Naming", "CA1716:IdentifiersShouldNotMatchKeywords", MessageId = "payload")]
        public static EventReply Decode(byte[] payload)
        {
            return Encoder.Instance.Decode(payload);
        }

        [SuppressMessage("Microsoft.Naming", "CA1716:IdentifiersShouldNotMatchKeywords", MessageId = "reader")]
        public static EventReply Decode(BACnetReader reader)
        {
            return Encoder.Instance.Decode(reader);
        }

        public bool Equals(EventReply other)
        {
            if (other == null)
            {
                return false;
            }
            if (ReferenceEquals(this, other))
            {
                return true;
            }
            // Compared by status value, so a newly built reply with NoError equals Success.
            return Status == other.Status;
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
            // Requires an exact type match, so a subclass instance never equals an EventReply.
            if (obj.GetType() != typeof(EventReply))
            {
                return false;
            }
            return Equals((EventReply)obj);
        }

        public override int GetHashCode()
        {
            // The hash uses the status alone, matching Equals.
            return status.GetHashCode();
        }

        private sealed class Encoder : BACnetEncoder<EventReply>
        {
            public static readonly Encoder Instance = new Encoder();

            [SuppressMessage("Microsoft.Naming", "CA1716:IdentifiersShouldNotMatchKeywords", MessageId = "writer")]
            [SuppressMessage("Microsoft.Naming", "CA1716:IdentifiersShouldNotMatchKeywords", MessageId = "data")]
            public override void Encode(EventReply data, BACnetWriter writer)
            {
                // The status is written as an application-tagged enumeration; Decode reads it with
                // ReadEnum16AP and casts it back to Status.
                writer.WriteEnumAP(data.status);
            }

            [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
            [SuppressMessage("Microsoft.Naming", "CA1716:IdentifiersShouldNotMatchKeywords", MessageId = "reader")]
            public override EventReply Decode(BACnetReader reader)
            {
                // Builds a new reply on each decode rather than returning Success or Failure,
                // which is fine because equality is by status.
                return new EventReply((Status)reader.ReadEnum16AP());
            }
        }
    }
}
