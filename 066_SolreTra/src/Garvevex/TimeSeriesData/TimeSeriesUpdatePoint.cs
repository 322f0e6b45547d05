/*
 * Represents one point identified by a string FQR, together with a non-empty list of time-series
 * update attributes, and gives it value equality and BACnet encoding. The nested Encoder writes
 * the FQR as context tag 0 followed by the attribute list. It decodes by reading the FQR and then
 * collecting attributes for as long as the next context tag is 1. The encode and decode members on
 * the point delegate to the shared Encoder.Instance.
 */
using System;
using System.Collections.Generic;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.TimeSeriesData
{
    public class TimeSeriesUpdatePoint : IEquatable<TimeSeriesUpdatePoint>, IBACnetEncodable<TimeSeriesUpdatePoint>
    {
        /// <summary>
        /// One shared attribute encoder both wraps plain attribute lists and decodes each
        /// attribute.
        /// </summary>
        private static readonly BACnetEncoder<TimeSeriesUpdateAttribute> UpdateAttributeEncoder = TimeSeriesUpdateAttribute.Encoder.Instance;
        private readonly string fqr;
        private readonly BACnetEncodableList<TimeSeriesUpdateAttribute> attributes;

        /// <summary>
        /// Wraps a plain list with the attribute encoder so that the list can encode itself.
        /// </summary>
        public TimeSeriesUpdatePoint(string fqr, IList<TimeSeriesUpdateAttribute> attributes) 
            : this(fqr, new BACnetEncodableList<TimeSeriesUpdateAttribute>(attributes, UpdateAttributeEncoder))
        {
        }

        public TimeSeriesUpdatePoint(string fqr, BACnetEncodableList<TimeSeriesUpdateAttribute> attributes)
        {
            // These checks run for either constructor, so a point without attributes is rejected.
            // Decoding a payload with no tag 1 elements therefore throws
            // ArgumentOutOfRangeException.
            if (attributes == null)
            {
                throw new ArgumentNullException("attributes");
            }
            if (attributes.Count == 0)
            {
                throw new ArgumentOutOfRangeException("attributes", "Must contain at least one attribute for this point");
            }

            this.fqr = fqr;
            this.attributes = attributes;
        }

        public string FQR
        {
            get { return fqr; }
        }

        public BACnetEncodableList<TimeSeriesUpdateAttribute> Attributes
        {
            get { return attributes; }
        }

        #region IBACnetEncodable<TimeSeriesUpdatePoint> Members

        public IBACnetEncoder<TimeSeriesUpdatePoint> GetEncoder()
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

        public static TimeSeriesUpdatePoint Decode(BACnetReader reader)
        {
            return Encoder.Instance.Decode(reader);
        }

        public static TimeSeriesUpdatePoint Decode(byte[] payload)
        {
            return Encoder.Instance.Decode(payload);
        }

        #endregion

        #region IEquatable<TimeSeriesUpdatePoint> Members

        public bool Equals(TimeSeriesUpdatePoint other)
        {
            if (other == null)
            {
                return false;
            }

            if (ReferenceEquals(this, other))
            {
                return true;
            }

            // The FQR is compared ordinally by string.Equals. The attribute lists go through the
            // static object.Equals, which handles null and reference equality before calling the
            // list's own Equals.
            return string.Equals(fqr, other.fqr) && Equals(attributes, other.attributes);
        }

        #endregion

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

            // Requires the exact runtime type, so an instance of a subclass never equals a base
            // instance.
            return obj.GetType() == GetType() && Equals((TimeSeriesUpdatePoint)obj);
        }

        public override int GetHashCode()
        {
            // Combines the FQR hash, multiplied by 397, with the list hash by XOR, using the same
            // two fields that Equals compares.
            return (fqr.GetHashCode() * 397) ^ attributes.GetHashCode();
        }

        public class Encoder : BACnetEncoder<TimeSeriesUpdatePoint>
        {
            public static readonly Encoder Instance = new Encoder();

            private const int TagFQR = 0;
            private const int TagAttribute = 1;

            public override void Encode(TimeSeriesUpdatePoint data, BACnetWriter writer)
            {
                writer.WriteStringCS(data.fqr, TagFQR);
                data.attributes.Encode(writer);
            }

            public override TimeSeriesUpdatePoint Decode(BACnetReader reader)
            {
               var fqr = reader.ReadStringCS(TagFQR);
                var attributes = new List<TimeSeriesUpdateAttribute>();
                // The loop continues only while the next context tag is 1, and the first other tag
                // ends the attribute list.
                while (reader.PeekAtTagNumberCS() == TagAttribute)
                {
                    attributes.Add(UpdateAttributeEncoder.Decode(reader));
                }
                // Passing a List selects the IList constructor, which wraps the list with
                // UpdateAttributeEncoder.
                return new TimeSeriesUpdatePoint(fqr, attributes);
            }
        }
    }
}
