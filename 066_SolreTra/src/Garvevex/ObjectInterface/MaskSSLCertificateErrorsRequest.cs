/*
 * A request carrying one flag that turns masking of SSL certificate errors on or off, encoded as a
 * single application-tagged BACnet boolean. The instance Encode and static Decode methods do the
 * work. The nested Encoder and its shared Instance only forward to them, so the type can be used
 * wherever an IBACnetEncoder is expected.
 */
using System;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.ObjectInterface
{
    public class MaskSSLCertificateErrorsRequest : IBACnetEncodable<MaskSSLCertificateErrorsRequest>, IEquatable<MaskSSLCertificateErrorsRequest>
    {
        private readonly bool mask;

        public bool Mask
        {
            get { return mask; }
        }

        public MaskSSLCertificateErrorsRequest(bool mask)
        {
            this.mask = mask;
        }

        public IBACnetEncoder<MaskSSLCertificateErrorsRequest> GetEncoder()
        {
            return Encoder.Instance;
        }

        /// <summary>
        /// Creates a fresh writer, so the returned bytes contain only this request.
        /// </summary>
        public byte[] Encode()
        {
            var writer = new BACnetWriter();
            Encode(writer);
            return writer.ToArray();
        }

        public void Encode(BACnetWriter writer)
        {
            writer.WriteBooleanAP(mask);
        }

        /// <summary>
        /// Reads from the start of the payload; any bytes after the boolean are not read.
        /// </summary>
        public static MaskSSLCertificateErrorsRequest Decode(byte[] payload)
        {
            return Decode(new BACnetReader(payload));
        }

        public static MaskSSLCertificateErrorsRequest Decode(BACnetReader reader)
        {
            return new MaskSSLCertificateErrorsRequest(reader.ReadBooleanAP());
        }

        public bool Equals(MaskSSLCertificateErrorsRequest other)
        {
            if (other == null)
            {
                return false;
            }

            if (!ReferenceEquals(this, other))
            {
                return other.mask.Equals(mask);
            }

            return true;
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
            // The exact type check means an instance of a derived class never equals a base
            // instance, even when the flags match.
            return obj.GetType() == typeof(MaskSSLCertificateErrorsRequest) && Equals((MaskSSLCertificateErrorsRequest)obj);
        }

        public override int GetHashCode()
        {
            // The hash is just the flag's hash, so only two distinct values occur.
            return mask.GetHashCode();
        }

        public sealed class Encoder : BACnetEncoder<MaskSSLCertificateErrorsRequest>
        {
            public static readonly MaskSSLCertificateErrorsRequest.Encoder Instance = new MaskSSLCertificateErrorsRequest.Encoder();

            public override void Encode(MaskSSLCertificateErrorsRequest data, BACnetWriter writer)
            {
                data.Encode(writer);
            }

            public override MaskSSLCertificateErrorsRequest Decode(BACnetReader reader)
            {
                return MaskSSLCertificateErrorsRequest.Decode(reader);
            }
        }
    }
}
