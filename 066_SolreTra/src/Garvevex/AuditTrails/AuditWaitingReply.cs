/*
 * Carries a wait delay as a TimeSpan, with NoDelay as a shared zero-delay instance, and serializes
 * it to BACnet as a double count of seconds. The instance and static encode and decode members all
 * forward to a single private Encoder, whose byte-array overloads come from BACnetEncoder.
 * Equality and hashing use the delay alone.
 */
using System;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.AuditTrails
{
    public class AuditWaitingReply : IBACnetEncodable<AuditWaitingReply>, IEquatable<AuditWaitingReply>
    {
        public static readonly AuditWaitingReply NoDelay = new AuditWaitingReply(TimeSpan.Zero);

        private readonly TimeSpan delay;

        /// <summary>
        /// The parameterless constructor yields a zero delay, so its result equals NoDelay.
        /// </summary>
        public AuditWaitingReply()
        {
            delay = TimeSpan.Zero;
        }

        public AuditWaitingReply(TimeSpan delay)
        {
            this.delay = delay;
        }

        public TimeSpan Delay => delay;

        public byte[] Encode()
        {
            return Encoder.Instance.Encode(this);
        }

        public void Encode(BACnetWriter writer)
        {
            Encoder.Instance.Encode(this, writer);
        }

        public static AuditWaitingReply Decode(byte[] payload)
        {
            return Encoder.Instance.Decode(payload);
        }

        public static AuditWaitingReply Decode(BACnetReader reader)
        {
            return Encoder.Instance.Decode(reader);
        }

        public IBACnetEncoder<AuditWaitingReply> GetEncoder()
        {
            return Encoder.Instance;
        }

        private sealed class Encoder : BACnetEncoder<AuditWaitingReply>
        {
            public static readonly Encoder Instance = new Encoder();

            public override void Encode(AuditWaitingReply data, BACnetWriter writer)
            {
                // Stores TotalSeconds, so a 1500 ms delay is written as 1.5 and read back through
                // TimeSpan.FromSeconds(1.5).
                writer.WriteDoubleAP(data.Delay.TotalSeconds);
            }

            public override AuditWaitingReply Decode(BACnetReader reader)
            {
                return new AuditWaitingReply(TimeSpan.FromSeconds(reader.ReadDoubleAP()));
            }
        }

        #region IEquatable<AuditWaitingReply>

        public bool Equals(AuditWaitingReply other)
        {
            if (other == null)
            {
                return false;
            }

            if (ReferenceEquals(this, other))
            {
                return true;
            }

            // Two replies are equal when their TimeSpan values match, so a decoded zero delay
            // equals NoDelay.
            return Equals(other.Delay, Delay);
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

            // Requires the exact runtime type, so derived instances never compare equal here.
            if (obj.GetType() != typeof(AuditWaitingReply))
            {
                return false;
            }

            return Equals((AuditWaitingReply) obj);
        }

        /// <summary>
        /// The hash follows Delay, keeping it consistent with Equals.
        /// </summary>
        public override int GetHashCode()
        {
            return Delay.GetHashCode();
        }
        #endregion
    }
}
