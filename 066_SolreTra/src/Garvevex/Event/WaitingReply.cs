/*
 * Wraps a delay as a reply payload, sent as a double holding the delay in seconds. Equality and
 * hashing use the delay alone. Every Encode and Decode overload goes through a single private
 * Encoder instance.
 */
using System;
using SolreTra.Garvevex.BACnet;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.Event
{
    public class WaitingReply : IBACnetEncodable<WaitingReply>, IEquatable<WaitingReply>
    {
        /// <summary>
        /// A shared zero-delay instance; the delay cannot change after construction, so it can be
        /// reused.
        /// </summary>
        public static readonly WaitingReply NoDelay = new WaitingReply(TimeSpan.Zero);

        private readonly TimeSpan delay;

        public WaitingReply()
        {
            // Without an argument, the delay is zero, the same as NoDelay.
            delay = TimeSpan.Zero;
        }

        public WaitingReply(TimeSpan delay)
        {
            this.delay = delay;
        }

        public TimeSpan Delay
        {
            get { return delay; }
        }

        public byte[] Encode()
        {
            return Encoder.Instance.Encode(this);
        }

        public void Encode(BACnetWriter writer)
        {
            Encoder.Instance.Encode(this, writer);
        }

        public static WaitingReply Decode(byte[] payload)
        {
            return Encoder.Instance.Decode(payload);
        }

        public static WaitingReply Decode(BACnetReader reader)
        {
            return Encoder.Instance.Decode(reader);
        }

        public IBACnetEncoder<WaitingReply> GetEncoder()
        {
            return Encoder.Instance;
        }

        public bool Equals(WaitingReply other)
        {
            if (other == null)
            {
                return false;
            }
            if (ReferenceEquals(this, other))
            {
                return true;
            }
            // Compares the two TimeSpan values, so replies with equal delays are equal.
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
            // Requires an exact type match, so a subclass instance never equals a WaitingReply.
            if (obj.GetType() != typeof(WaitingReply))
            {
                return false;
            }
            return Equals((WaitingReply)obj);
        }

        public override int GetHashCode()
        {
            return delay.GetHashCode();
        }

        private sealed class Encoder : BACnetEncoder<WaitingReply>
        {
            public static readonly Encoder Instance = new Encoder();

            public override void Encode(WaitingReply data, BACnetWriter writer)
            {
                // The delay goes on the wire as total seconds in a double; for example, 1.5
                // seconds is written as 1.5.
                writer.WriteDoubleAP(data.Delay.TotalSeconds);
            }

            public override WaitingReply Decode(BACnetReader reader)
            {
                // Turns the double back into a TimeSpan with TimeSpan.FromSeconds, reversing
                // Encode; for example, 1.5 becomes 1.5 seconds.
                return new WaitingReply(TimeSpan.FromSeconds(reader.ReadDoubleAP()));
            }
        }
    }
}
