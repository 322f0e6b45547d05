/*
 * Wraps one status code as an error payload, encoded as a single application-tagged enumeration
 * and compared by status alone. The instance and static Encode and Decode methods all delegate to
 * one shared private Encoder instance, so the wire format is defined in one place.
 */
using System;
using SolreTra.Garvevex.BACnet;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.Event
{
    public class EventError : IBACnetEncodable<EventError>, IEquatable<EventError>
    {
        private readonly Status status;

        /// <summary>
        /// Without an argument, the error carries NoError.
        /// </summary>
        public EventError()
        {
            status = Status.NoError;
        }

        public EventError(Status status)
        {
            this.status = status;
        }

        public Status Status
        {
            get { return status; }
        }

        public bool Equals(EventError other)
        {
            if (other == null)
            {
                return false;
            }
            if (ReferenceEquals(this, other))
            {
                return true;
            }
            // Uses the static object.Equals on the two statuses, so two errors with the same code
            // are equal.
            return Equals(other.status, status);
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
            // Requires an exact type match, so an instance of a subclass never equals an
            // EventError.
            if (obj.GetType() != typeof(EventError))
            {
                return false;
            }
            return Equals((EventError)obj);
        }

        public override int GetHashCode()
        {
            // The hash comes from the status alone, which keeps it consistent with Equals.
            return status.GetHashCode();
        }

        public override string ToString()
        {
            return string.Format("Status: {0}", status);
        }

        public IBACnetEncoder<EventError> GetEncoder()
        {
            return Encoder.Instance;
        }

        public void Encode(BACnetWriter writer)
        {
            Encoder.Instance.Encode(this, writer);
        }

        public byte[] Encode()
        {
            return Encoder.Instance.Encode(this);
        }

        public static EventError Decode(byte[] payload)
        {
            return Encoder.Instance.Decode(payload);
        }

        public static EventError Decode(BACnetReader reader)
        {
            return Encoder.Instance.Decode(reader);
        }

        private sealed class Encoder : BACnetEncoder<EventError>
        {
            public static readonly Encoder Instance = new Encoder();

            public override void Encode(EventError data, BACnetWriter writer)
            {
                // Encode and Decode must stay paired: the status is written as an int with
                // WriteEnumAP and read back with ReadEnum16AP.
                writer.WriteEnumAP((int)data.status);
            }

            public override EventError Decode(BACnetReader reader)
            {
                var status = (Status)reader.ReadEnum16AP();
                return new EventError(status);
            }
        }
    }
}
