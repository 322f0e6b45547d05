/*
 * Describes one object that failed in a write-attributes response: how the object is identified,
 * the failure status and, optionally, which attribute failed. Encoding to and from BACnet data
 * goes through the shared Encoder instance. The object is identified by a choice: a non-empty FQR
 * string under context tag 2, otherwise the numeric id under context tag 3. The status follows as
 * an application-tagged enumeration, and the failed attribute is written under context tag 0 only
 * when it is known. Instances cannot change after construction and compare by all four fields.
 */
using System;
using SolreTra.Garvevex.BACnet;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.ObjectInterface
{
    /// <summary>
    /// Element of BACnetValue representing a single object in a FailedWriteAttributes response
    /// Complex - has both required and optional attributes.
    /// </summary>
    public class FailedWriteAttributesObject : IBACnetEncodable<FailedWriteAttributesObject>, IEquatable<FailedWriteAttributesObject>
    {
        private readonly string objFQR;
        private readonly uint bacoid;
        private readonly Status failedStatus;
        private readonly ClassAttr failedAttr;

        public string ObjFQR
        {
            get { return objFQR; }
        }

        public uint Bacoid
        {
            get { return bacoid; }
        }

        public Status FailedStatus
        {
            get { return failedStatus; }
        }

        public ClassAttr FailedAttr
        {
            get { return failedAttr; }
        }

        /// <summary>
        /// Nothing is validated here; a null or empty FQR means the numeric id is what gets
        /// encoded.
        /// </summary>
        public FailedWriteAttributesObject(string objFQR, uint bacoid, Status status, ClassAttr failedAttr)
        {
            this.objFQR = objFQR;
            this.bacoid = bacoid;
            this.failedStatus = status;
            this.failedAttr = failedAttr;
        }

        /// <summary>
        /// With no FQR and no failed attribute, this instance encodes as id 0 followed by the
        /// status, with no tag 0 item.
        /// </summary>
        public FailedWriteAttributesObject()
            : this(null, 0, Status.Null, ClassAttr.PropertyUnknown)
        {
        }

        public IBACnetEncoder<FailedWriteAttributesObject> GetEncoder()
        {
            return Encoder.Instance;
        }

        public bool Equals(FailedWriteAttributesObject other)
        {
            if (other == null)
            {
                return false;
            }
            if (ReferenceEquals(this, other))
            {
                return true;
            }
            return Equals(other.objFQR, objFQR) && other.bacoid == bacoid && Equals(other.failedStatus, failedStatus) && Equals(other.failedAttr, failedAttr);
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
            if (obj.GetType() != typeof(FailedWriteAttributesObject))
            {
                return false;
            }
            return Equals((FailedWriteAttributesObject)obj);
        }

        public override int GetHashCode()
        {
            unchecked
            {
                // The status is not part of the hash, so objects that differ only in status share
                // a hash code while Equals still tells them apart.
                return (((objFQR == null ? 0 : objFQR.GetHashCode()) * 397) ^ bacoid.GetHashCode()) * 397 ^ failedAttr.GetHashCode();
            }
        }

        public sealed class Encoder : BACnetEncoder<FailedWriteAttributesObject>
        {
            public static readonly FailedWriteAttributesObject.Encoder Instance = new FailedWriteAttributesObject.Encoder();

            public override void Encode(FailedWriteAttributesObject data, BACnetWriter writer)
            {
                // An empty FQR is treated like a missing one: the numeric id is written instead,
                // and decoding then yields a null FQR.
                if (string.IsNullOrEmpty(data.objFQR))
                {
                    writer.WriteUnsignedCS(data.bacoid, FailedWriteAttributesObject.Encoder.TagBacoid);
                }
                else
                {
                    writer.WriteStringCS(data.objFQR, FailedWriteAttributesObject.Encoder.TagObjectFQR);
                }

                writer.WriteEnumAP(data.failedStatus);
                if (data.failedAttr != ClassAttr.PropertyUnknown)
                {
                    writer.WriteEnumCS(data.failedAttr, FailedWriteAttributesObject.Encoder.TagFailedAttribute);
                }
            }

            public override FailedWriteAttributesObject Decode(BACnetReader reader)
            {
                string objFQR = null;
                uint bacoid = 0;

                // Peeks at the next tag without consuming it to find out which identifier was
                // written; only tags 2 and 3 are accepted.
                int choice = reader.PeekAtTagNumberCS();
                if (choice == FailedWriteAttributesObject.Encoder.TagObjectFQR)
                {
                    objFQR = reader.ReadStringCS(FailedWriteAttributesObject.Encoder.TagObjectFQR);
                }
                else if (choice == FailedWriteAttributesObject.Encoder.TagBacoid)
                {
                    bacoid = reader.ReadUnsignedCS(FailedWriteAttributesObject.Encoder.TagBacoid);
                }
                else
                {
                    throw new BACnetException("A choice of tags is expected in FailedWriteAttributesObject decode");
                }
                // Defaults to PropertyUnknown, the same value the encoder leaves out, so an absent
                // tag 0 item decodes back to the original value.
                var failedAttr = ClassAttr.PropertyUnknown;
                var status = (Status)(ushort)reader.ReadEnumAP();
                // The end-of-stream check comes first because the failed attribute may be the
                // omitted last item, and this avoids peeking past the end.
                if (!reader.EndOfStream && reader.PeekAtTagNumberCS() == FailedWriteAttributesObject.Encoder.TagFailedAttribute)
                {
                    failedAttr = (ClassAttr)(ushort)reader.ReadEnumCS(FailedWriteAttributesObject.Encoder.TagFailedAttribute);
                }
                return new FailedWriteAttributesObject(objFQR, bacoid, status, failedAttr);
            }

            /// <summary>
            /// These tag numbers are shared by Encode and Decode and must stay the same on both
            /// sides; the status has no context tag because it is application-tagged.
            /// </summary>
            private const int TagFailedAttribute = 0;
            private const int TagObjectFQR = 2;
            private const int TagBacoid = 3;
        }
    }
}
