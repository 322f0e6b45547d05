using SolreTra.Garvevex.BACnet;
using System;

namespace SolreTra.Garvevex.TrendLog
{
    /// <summary>
    /// A TLM reply FQR object.
    /// </summary>
    public class TLMReplyFQRObject : IEquatable<TLMReplyFQRObject>, IBACnetEncodable<TLMReplyFQRObject>
    {
        /// <summary>
        /// A constructor.
        /// </summary>
        public TLMReplyFQRObject(ObjectIdentifier? objectId,
                                 ObjectIdentifier? deviceId,
                                 string fqr,
                                 uint? attributeId,
                                 ushort? objectEnumSet,
                                 ushort? objectUnit,
                                 ushort? displayPrecision,
                                 uint? elementIndex)
        {
            // No combination of arguments is checked here. The encoder decides which ones are
            // written.
            Fqr = fqr;
            DeviceId = deviceId;
            ObjectId = objectId;
            AttributeId = attributeId;
            ObjectEnumSet = objectEnumSet;
            ObjectUnit = objectUnit;
            DisplayPrecision = displayPrecision;
            ElementIndex = elementIndex;
            encoder = new Encoder();
        }

        /// <summary>
        /// A constructor.
        /// </summary>
        public TLMReplyFQRObject()
        {
            // This leaves every field null. Encoding such an object still writes an object
            // identifier and an attribute id, using their default values.
            encoder = new Encoder();
        }

        /// <summary>
        /// Gets the attribute identifier.
        /// </summary>
        public uint? AttributeId { get; }

        /// <summary>
        /// Gets the device identifier.
        /// </summary>
        public ObjectIdentifier? DeviceId { get; }

        /// <summary>
        /// Gets the display precision.
        /// </summary>
        public ushort? DisplayPrecision { get; }

        /// <summary>
        /// Gets the fqr.
        /// </summary>
        public string Fqr { get; }

        /// <summary>
        /// Gets the object enum set.
        /// </summary>
        public ushort? ObjectEnumSet { get; }

        /// <summary>
        /// Gets the object identifier.
        /// </summary>
        public ObjectIdentifier? ObjectId { get; }

        /// <summary>
        /// Gets the object unit.
        /// </summary>
        public ushort? ObjectUnit { get; }

        /// <summary>
        /// Gets the element index.
        /// </summary>
        public uint? ElementIndex { get; }

        /// <summary>
        /// Encodes this object and returns it as a byte array.
        /// </summary>
        /// <returns> A byte array. </returns>
        public byte[] Encode()
        {
            // The array holds this record alone.
            var writer = new BACnetWriter();
            encoder.Encode(this, writer);

            return writer.ToArray();
        }

        /// <summary>
        /// Encodes this object to BACnetWriter.
        /// </summary>
        public void Encode(BACnetWriter writer)
        {
            encoder.Encode(this, writer);
        }

        /// <summary>
        /// Decodes a byte array.
        /// </summary>
        /// <returns> A TLMReplyFQRObject. </returns>
        public new static TLMReplyFQRObject Decode(byte[] encodedPayload)
        {
            var encoder = new Encoder();
            return encoder.Decode(encodedPayload);
        }

        /// <summary>
        /// Decodes a BACnetReader.
        /// </summary>
        public new static TLMReplyFQRObject Decode(BACnetReader reader)
        {
            var encoder = new Encoder();
            return encoder.Decode(reader);
        }

        /// <summary>
        /// indicates whether the values of the specified are equal to the values of this instance.
        /// </summary>
        /// <returns>
        /// True if the values of both instances are equal; otherwise, False.
        /// </returns>
        public override bool Equals(object obj)
        {
            return Compare(obj);
        }

        /// <inheritdoc />
        public override int GetHashCode()
        {
            // This fold covers the same eight fields Compare checks, so equal records give equal
            // hashes.
            int hash = 1;
            hash = (31 * hash) + (AttributeId == null ? 0 : AttributeId.GetHashCode());
            hash = (31 * hash) + (DeviceId == null ? 0 : DeviceId.GetHashCode());
            hash = (31 * hash) + (DisplayPrecision == null ? 0 : DisplayPrecision.GetHashCode());
            hash = (31 * hash) + (ElementIndex == null ? 0 : ElementIndex.GetHashCode());
            hash = (31 * hash) + (Fqr == null ? 0 : Fqr.GetHashCode());
            hash = (31 * hash) + (ObjectEnumSet == null ? 0 : ObjectEnumSet.GetHashCode());
            hash = (31 * hash) + (ObjectId == null ? 0 : ObjectId.GetHashCode());
            hash = (31 * hash) + (ObjectUnit == null ? 0 : ObjectUnit.GetHashCode());
            return hash;
        }

        /// <summary>
        /// indicates whether the values of the specified are equal to the values of this instance.
        /// </summary>
        /// <returns>
        /// True if the values of both instances are equal; otherwise, False.
        /// </returns>
        public bool Equals(TLMReplyFQRObject other)
        {
            return Compare(other);
        }

        /// <summary>
        /// This should be used if looking for a specific encoder.
        /// </summary>
        /// <returns> IBACnetEncoder&lt;TLMReplyFQRObject&gt; </returns>
        public IBACnetEncoder<TLMReplyFQRObject> GetEncoder()
        {
            return encoder;
        }

        /// <summary>
        /// Compares the object of type TLMReplyFQRObject.
        /// </summary>
        private bool Compare(object obj)
        {
            // Null is ruled out before the reference check. Either order gives the same result.
            if (obj == null)
            {
                return false;
            }

            if (ReferenceEquals(this, obj))
            {
                return true;
            }

            if (!(obj is TLMReplyFQRObject))
            {
                return false;
            }

            var other = (TLMReplyFQRObject)obj;

            // Each nullable field is compared the same way: null matches only null, and present
            // values must be equal.
            if (AttributeId == null)
            {
                if (other.AttributeId != null)
                {
                    return false;
                }
            }
            else if (!AttributeId.Equals(other.AttributeId))
            {
                return false;
            }

            if (DeviceId == null)
            {
                if (other.DeviceId != null)
                {
                    return false;
                }
            }
            else if (!DeviceId.Equals(other.DeviceId))
            {
                return false;
            }

            if (DisplayPrecision == null)
            {
                if (other.DisplayPrecision != null)
                {
                    return false;
                }
            }
            else if (!DisplayPrecision.Equals(other.DisplayPrecision))
            {
                return false;
            }

            if (ElementIndex == null)
            {
                if (other.ElementIndex != null)
                {
                    return false;
                }
            }
            else if (!ElementIndex.Equals(other.ElementIndex))
            {
                return false;
            }

            if (Fqr == null)
            {
                if (other.Fqr != null)
                {
                    return false;
                }
            }
            else if (!Fqr.Equals(other.Fqr))
            {
                return false;
            }

            if (ObjectEnumSet == null)
            {
                if (other.ObjectEnumSet != null)
                {
                    return false;
                }
            }
            else if (!ObjectEnumSet.Equals(other.ObjectEnumSet))
            {
                return false;
            }

            if (ObjectId == null)
            {
                if (other.ObjectId != null)
                {
                    return false;
                }
            }
            else if (!ObjectId.Equals(other.ObjectId))
            {
                return false;
            }

            if (ObjectUnit == null)
            {
                if (other.ObjectUnit != null)
                {
                    return false;
                }
            }
            else if (!ObjectUnit.Equals(other.ObjectUnit))
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// A private class for supporting a BACnet encoder/decoder for this class.
        /// </summary>
        private sealed class Encoder : BACnetEncoder<TLMReplyFQRObject>
        {
            /// <inheritdoc />
            public override void Encode(TLMReplyFQRObject data, BACnetWriter writer)
            {
                // The record names its point one of two ways, either by object and device
                // identifiers or by an FQR string. An FQR, when present, takes the place of both
                // identifiers.
                if (data.Fqr == null)
                {
                    // When there is no FQR, the object identifier is always written, using the
                    // default value if ObjectId is null, so the record always names a point.
                    writer.WriteObjectIdentifierCS(data.ObjectId.GetValueOrDefault(), TAG_OBJECT);
                    if (data.DeviceId != null)
                    {
                        // The device identifier follows the object identifier and is written only
                        // when present.
                        writer.WriteObjectIdentifierCS(data.DeviceId.Value, TAG_DEVICE);
                    }
                }
                else
                {
                    writer.WriteStringCS(data.Fqr, TAG_FQR);
                }

                // The attribute id is a required application-tagged value and is written even when
                // null, as its default. Decode therefore reads it back as a plain value and cannot
                // tell a null from the default.
                writer.WriteEnumAP(data.AttributeId.GetValueOrDefault());
                // The trailing optional fields are written in tag order 6, 3, 4, 5. Decode peeks
                // for them in this same order, so both methods must keep it.
                if (data.ElementIndex != null)
                {
                    writer.WriteUnsignedCS(data.ElementIndex.Value, TAG_ELEMENT_INDEX);
                }

                if (data.ObjectEnumSet != null)
                {
                    writer.WriteEnumCS(data.ObjectEnumSet.Value, TAG_ENUM_SET);
                }

                if (data.ObjectUnit != null)
                {
                    writer.WriteEnumCS(data.ObjectUnit.Value, TAG_UNIT);
                }

                if (data.DisplayPrecision != null)
                {
                    writer.WriteEnumCS(data.DisplayPrecision.Value, TAG_PRECISION);
                }
            }

            /// <inheritdoc />
            public override TLMReplyFQRObject Decode(BACnetReader reader)
            {
                string fqr = null;
                ObjectIdentifier? deviceId = null;
                ObjectIdentifier? objectId = null;
                ushort? enumSet = null;
                ushort? objectUnit = null;
                ushort? displayPrecision = null;
                uint? elementIndex = null;

                // The device identifier is looked for only right after an object identifier,
                // matching how the encoder writes them.
                if (reader.PeekAtTagNumberCS() == TAG_OBJECT)
                {
                    objectId = reader.ReadObjectIdentifierCS(TAG_OBJECT);
                    if (reader.PeekAtTagNumberCS() == TAG_DEVICE)
                    {
                        deviceId = reader.ReadObjectIdentifierCS(TAG_DEVICE);
                    }
                }

                // This is checked even after an object identifier was found, so a payload carrying
                // both decodes both.
                if (reader.PeekAtTagNumberCS() == TAG_FQR)
                {
                    fqr = reader.ReadStringCS(TAG_FQR);
                }

                // This read is unconditional because the encoder always writes the attribute id at
                // this position.
                var attributeId = reader.ReadEnumAP();
                if (reader.PeekAtTagNumberCS() == TAG_ELEMENT_INDEX)
                {
                    elementIndex = reader.ReadUnsignedCS(TAG_ELEMENT_INDEX);
                }

                if (reader.PeekAtTagNumberCS() == TAG_ENUM_SET)
                {
                    // These enum fields are narrowed to 16 bits, so any higher bits in the decoded
                    // value are dropped.
                    enumSet = (ushort)reader.ReadEnumCS(TAG_ENUM_SET);
                }

                if (reader.PeekAtTagNumberCS() == TAG_UNIT)
                {
                    objectUnit = (ushort)reader.ReadEnumCS(TAG_UNIT);
                }

                if (reader.PeekAtTagNumberCS() == TAG_PRECISION)
                {
                    displayPrecision = (ushort)reader.ReadEnumCS(TAG_PRECISION);
                }

                // The constructor argument order is object, device, fqr, which differs from the
                // order the fields are read in.
                return new TLMReplyFQRObject(objectId,
                                             deviceId,
                                             fqr,
                                             attributeId,
                                             enumSet,
                                             objectUnit,
                                             displayPrecision,
                                             elementIndex);
            }
        }

        /// <summary>
        /// The encoder.
        /// </summary>
        private readonly Encoder encoder;

        /// <summary>
        /// The element index tag.
        /// </summary>
        private const byte TAG_ELEMENT_INDEX = 6;

        /// <summary>
        /// The device identifier.
        /// </summary>
        private const byte TAG_DEVICE = 1;

        /// <summary>
        /// The FQR tag.
        /// </summary>
        private const byte TAG_FQR = 2;

        /// <summary>
        /// The object identifier.
        /// </summary>
        private const byte TAG_OBJECT = 0;

        /// <summary>
        /// The enum set (enum type).
        /// </summary>
        private const byte TAG_ENUM_SET = 3;

        /// <summary>
        /// The unit.
        /// </summary>
        private const byte TAG_UNIT = 4;

        /// <summary>
        /// The display precision.
        /// </summary>
        private const byte TAG_PRECISION = 5;
    }
}
