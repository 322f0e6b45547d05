/*
 * Carries one object's fully qualified reference together with a global status number, and
 * serializes them as an application-tagged string followed by an application-tagged enumerated
 * value. DetailedUpdate holds a list of these between its tag 1 markers. The reference travels as
 * text: Encode writes Reference.ToString() and Decode rebuilds it with the FullyQualifiedReference
 * string constructor, so a round trip depends on those two producing and accepting the same text.
 */
using System;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.GlobalStatusIndicator
{
    public class ObjectUpdate : IBACnetEncodable<ObjectUpdate>, IEquatable<ObjectUpdate>
    {
        private readonly FullyQualifiedReference reference;
        private readonly uint globalStatus;

        public FullyQualifiedReference Reference
        {
            get { return reference; }
        }

        public uint GlobalStatus
        {
            get { return globalStatus; }
        }

        public ObjectUpdate(FullyQualifiedReference reference, uint globalStatus)
        {
            if (reference == null)
            {
                throw new ArgumentNullException("reference");
            }

            this.reference = reference;
            this.globalStatus = globalStatus;
        }

        /// <summary>
        /// Default instance uses a default reference and a status of 0.
        /// </summary>
        public ObjectUpdate()
        {
            reference = new FullyQualifiedReference();
        }

        public override bool Equals(object obj)
        {
            return Equals(obj as ObjectUpdate);
        }

        public override int GetHashCode()
        {
            // Same multiply-by-397-then-XOR scheme as the other types; a status of 0 leaves the
            // reference hash times 397 unchanged.
            return reference.GetHashCode() * 397 ^ GlobalStatus.GetHashCode();
        }

        public bool Equals(ObjectUpdate other)
        {
            if (other == null)
            {
                return false;
            }

            // The cheap integer comparison runs first so a status mismatch returns before the
            // references are compared.
            if (GlobalStatus != other.GlobalStatus)
            {
                return false;
            }

            return Reference == other.Reference;
        }

        public static ObjectUpdate Decode(byte[] payload)
        {
            return Decode(new BACnetReader(payload));
        }

        public static ObjectUpdate Decode(BACnetReader reader)
        {
            FullyQualifiedReference reference = new FullyQualifiedReference(reader.ReadStringAP());
            // The status is read as an enumerated value, matching WriteEnumAP in Encode, not as an
            // unsigned integer.
            uint globalStatus = reader.ReadEnumAP();
            return new ObjectUpdate(reference, globalStatus);
        }

        public byte[] Encode()
        {
            BACnetWriter writer = new BACnetWriter();
            Encode(writer);
            return writer.ToArray();
        }

        public void Encode(BACnetWriter writer)
        {
            writer.WriteStringAP(Reference.ToString());
            writer.WriteEnumAP(GlobalStatus);
        }

        public IBACnetEncoder<ObjectUpdate> GetEncoder()
        {
            return new Encoder();
        }

        /// <summary>
        /// Forwards to ObjectUpdate's Encode and static Decode.
        /// </summary>
        private sealed class Encoder : IBACnetEncoder<ObjectUpdate>
        {
            public byte[] Encode(ObjectUpdate data)
            {
                return data.Encode();
            }

            public void Encode(ObjectUpdate data, BACnetWriter writer)
            {
                data.Encode(writer);
            }

            public ObjectUpdate Decode(byte[] payload)
            {
                return ObjectUpdate.Decode(payload);
            }

            public ObjectUpdate Decode(BACnetReader reader)
            {
                return ObjectUpdate.Decode(reader);
            }
        }
    }
}
