/*
 * Carries a device hostname as a request and converts it to and from BACnet bytes, where the whole
 * payload is one string. Decoding rebuilds the request through the constructor, so a null hostname
 * is rejected both at construction and on decode. A nested stateless Encoder exposes the same
 * encode and decode members through IBACnetEncoder, which reaches the private reader-based Decode
 * that outside callers cannot call directly. Equality and hashing depend only on the hostname.
 */
using System;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.Connection
{
    
    public class NonSiteDeviceRequest : IEquatable<NonSiteDeviceRequest>, IBACnetEncodable<NonSiteDeviceRequest>
    {
        private readonly string deviceHostname;

        public string DeviceHostname => deviceHostname;


        public NonSiteDeviceRequest(string deviceHostname)
        {
            if (deviceHostname == null)
            {
                throw new ArgumentNullException(nameof(deviceHostname));
            }

            this.deviceHostname = deviceHostname;
        }

        public byte[] Encode()
        {
            // A new writer per call means the array contains only this request's hostname.
            var writer = new BACnetWriter();
            Encode(writer);
            return writer.ToArray();
        }

        public void Encode(BACnetWriter writer)
        {
            writer.WriteStringAP(DeviceHostname);
        }

        public static NonSiteDeviceRequest Decode(byte[] encodedBuffer)
        {
            return Decode(new BACnetReader(encodedBuffer));
        }

        private static NonSiteDeviceRequest Decode(BACnetReader rdr)
        {
            return new NonSiteDeviceRequest(rdr.ReadStringAP());
        }
        
        #region IBACnetEncodable<NonSiteDeviceRequest>

        /// <summary>
        /// Each call allocates a fresh forwarding Encoder.
        /// </summary>
        public IBACnetEncoder<NonSiteDeviceRequest> GetEncoder()
        {
            return new Encoder();
        }

        class Encoder : IBACnetEncoder<NonSiteDeviceRequest>
        {
            public byte[] Encode(NonSiteDeviceRequest data)
            {
                return data.Encode();
            }

            public void Encode(NonSiteDeviceRequest data, BACnetWriter writer)
            {
                data.Encode(writer);
            }

            public NonSiteDeviceRequest Decode(byte[] payload)
            {
                return NonSiteDeviceRequest.Decode(payload);
            }

            public NonSiteDeviceRequest Decode(BACnetReader reader)
            {
                return NonSiteDeviceRequest.Decode(reader);
            }
        }

        #endregion

        #region IEquatable<NonSiteDeviceRequest>

        public bool Equals(NonSiteDeviceRequest other)
        {
            // The hostname comparison is ordinal and case-sensitive; a null argument yields false
            // rather than throwing.
            return other != null && DeviceHostname.Equals(other.DeviceHostname);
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
            if (obj.GetType() != typeof(NonSiteDeviceRequest))
            {
                return false;
            }
            return Equals((NonSiteDeviceRequest)obj);
        }

        public override int GetHashCode()
        {
            // Since the constructor rejects null, constructed instances hash by the hostname's own
            // hash code, which keeps hashing consistent with Equals.
            return deviceHostname == null ? 0 : deviceHostname.GetHashCode();
        }

        #endregion
    }

}
