/*
 * Represents a reply that carries one Status, with ready-made Success and Failure instances, value
 * equality on the status and BACnet encoding through a shared private Encoder. The instance Encode
 * methods and static Decode overloads all delegate to that encoder, whose byte-array forms are
 * inherited from BACnetEncoder.
 */
using System;
using SolreTra.Garvevex.BACnet;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.AuditTrails
{
    public class AuditReply : IBACnetEncodable<AuditReply>, IEquatable<AuditReply>
    {
        private readonly Status status;

        public AuditReply(Status status)
        {
            this.status = status;
        }

        public Status Status => status;

        public static readonly AuditReply Success = new AuditReply(Status.Success);

        /// <summary>
        /// Failure carries IWS_SchemaValidationFailed, so any reply decoded with that status
        /// compares equal to this instance.
        /// </summary>
        public static readonly AuditReply Failure = new AuditReply(Status.IWS_SchemaValidationFailed);

        public IBACnetEncoder<AuditReply> GetEncoder()
        {
            return Encoder.Instance;
        }

        public byte[] Encode()
        {
            return Encoder.Instance.Encode(this);
        }

        public void Encode(BACnetWriter writer)
        {
            Encoder.Instance.Encode(this, writer);
        }

        public static AuditReply Decode(byte[] payload)
        {
            return Encoder.Instance.Decode(payload);
        }

        public static AuditReply Decode(BACnetReader reader)
        {
            return Encoder.Instance.Decode(reader);
        }

        private sealed class Encoder : BACnetEncoder<AuditReply>
        {
            public static readonly Encoder Instance = new Encoder();

            public override void Encode(AuditReply data, BACnetWriter writer)
            {
                // Writes the status directly as an enum; Decode reads it with ReadEnum16AP and
                // casts it to Status.
                writer.WriteEnumAP(data.status);
            }

            public override AuditReply Decode(BACnetReader reader)
            {
                return new AuditReply((Status) reader.ReadEnum16AP());
            }
        }

        /// <summary>
        /// Equality rests on Status only, so a reply decoded with Status.Success equals
        /// AuditReply.Success even though they are different objects.
        /// </summary>
        public bool Equals(AuditReply other)
        {
            if (other == null)
            {
                return false;
            }

            if (ReferenceEquals(this, other))
            {
                return true;
            }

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

            // An exact type match is required, so subclasses never equal an AuditReply through
            // this overload.
            if (obj.GetType() != typeof(AuditReply))
            {
                return false;
            }

            return Equals((AuditReply) obj);
        }

        public override int GetHashCode()
        {
            return status.GetHashCode();
        }
    }
}
