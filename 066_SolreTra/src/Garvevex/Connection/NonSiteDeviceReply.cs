/*
 * Pairs a device hostname with a numeric device id and converts the pair to and from BACnet bytes.
 * Encoding writes the hostname string and then the unsigned id. Decoding reads them back in that
 * order and rebuilds the object through the constructor, so a null hostname is rejected on both
 * paths. The nested Encoder adds no logic of its own: it forwards the IBACnetEncoder calls to the
 * class's Encode and Decode members, which lets callers holding the interface reach the private
 * reader-based Decode. Equality compares both fields.
 */
using System;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.Connection
{
    
    public class NonSiteDeviceReply : IEquatable<NonSiteDeviceReply>, IBACnetEncodable<NonSiteDeviceReply>
    {
        private readonly string deviceHostname;
        private readonly uint deviceId;

        public string DeviceHostname => deviceHostname;
        public uint DeviceId => deviceId;

        /// <summary>
        /// The hostname must not be null; the id accepts any uint, including zero.
        /// </summary>
        public NonSiteDeviceReply(string deviceHostname, uint deviceId)
        {
            if (deviceHostname == null)
            {
                throw new ArgumentNullException(nameof(deviceHostname));
            }

            this.deviceHostname = deviceHostname;
            this.deviceId = deviceId;
        }

        public byte[] Encode()
        {
            // A fresh writer is used, so the returned array holds only this reply's hostname and
            // id.
            var writer = new BACnetWriter();
            Encode(writer);
            return writer.ToArray();
        }

        public void Encode(BACnetWriter writer)
        {
            writer.WriteStringAP(DeviceHostname);
            writer.WriteUnsignedAP(DeviceId);
        }

        public static NonSiteDeviceReply Decode(byte[] encodedBuffer)
        {
            return Decode(new BACnetReader(encodedBuffer));
        }

        /// <summary>
        /// Reads the fields in the order Encode writes them, hostname first and then id.
        /// </summary>
        private static NonSiteDeviceReply Decode(BACnetReader rdr)
        {
            var hostname = rdr.ReadStringAP();
            var deviceId = rdr.ReadUnsignedAP();
            return new NonSiteDeviceReply(hostname, deviceId);
        }

        #region IBACnetEncodable<NonSiteDeviceReply>
        
        public IBACnetEncoder<NonSiteDeviceReply> GetEncoder()
        {
            // Returns a new forwarding Encoder on every call; it holds no state.
            return new Encoder();
        }

        class Encoder : IBACnetEncoder<NonSiteDeviceReply>
        {
            public byte[] Encode(NonSiteDeviceReply data)
            {
                return data.Encode();
            }

            public void Encode(NonSiteDeviceReply data, BACnetWriter writer)
            {
                data.Encode(writer);
            }

            public NonSiteDeviceReply Decode(byte[] payload)
            {
                return NonSiteDeviceReply.Decode(payload);
            }

            public NonSiteDeviceReply Decode(BACnetReader reader)
            {
                return NonSiteDeviceReply.Decode(reader);
            }
        }

        #endregion

        #region IEquatable<NonSiteDeviceReply>

        public bool Equals(NonSiteDeviceReply other)
        {
            if (other == null)
            {
                return false;
            }

            // The hostname comparison is ordinal and case-sensitive, so "Dev1" and "dev1" differ.
            return DeviceHostname.Equals(other.DeviceHostname) && DeviceId.Equals(other.DeviceId);
        }

        public override bool Equals(object obj)
        {
            if (ReferenceEquals(null, obj))
            {
                return false;
            }
            if (ReferenceEquals(this, obj))
            {
                return true;
            }
            if (obj.GetType() != typeof(NonSiteDeviceReply))
            {
                return false;
            }
            return Equals((NonSiteDeviceReply)obj);
        }

        public override int GetHashCode()
        {
            unchecked
            {
                // Combines the hostname hash multiplied by 397 with the id hash. The unchecked
                // block lets the multiplication wrap instead of throwing on overflow.
                return ((deviceHostname != null ? deviceHostname.GetHashCode() : 0) * 397) ^ deviceId.GetHashCode();
            }
        }

        #endregion

    }



}
