/*
 * Pairs one device's identity with a list of per-object status updates and converts that pair to
 * and from BACnet bytes. Encode writes the DeviceInfo fields first with no tag of their own, then
 * the ObjectUpdate list wrapped in context tag 1. Decode must read the same parts in the same
 * order from one shared reader, so the nested DeviceInfo and ObjectUpdate codecs each consume
 * their bytes from the reader's current position. Fields are readonly and set only in a
 * constructor, and the nested Encoder lets generic code reach the static Decode through an
 * instance.
 */
using System;
using System.Collections.Generic;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.GlobalStatusIndicator
{
    public class DetailedUpdate : IBACnetEncodable<DetailedUpdate>, IEquatable<DetailedUpdate>
    {
        /// <summary>
        /// Context tag number that brackets the update list; Encode and Decode both read this
        /// constant so the opening and closing tags on the wire match.
        /// </summary>
        private const byte TagObjectInfo = 1;
        private readonly DeviceInfo device;
        private readonly BACnetEncodableList<ObjectUpdate> updates;

        public DeviceInfo Device
        {
            get { return device; }
        }

        public BACnetEncodableList<ObjectUpdate> Updates
        {
            get { return updates; }
        }

        public DetailedUpdate(DeviceInfo device, IList<ObjectUpdate> updates)
        {
            if (device == null)
            {
                throw new ArgumentNullException("device");
            }

            if (updates == null)
            {
                throw new ArgumentNullException("updates");
            }

            this.device = device;
            // The caller's list is placed in a BACnetEncodableList because that is the type whose
            // Encode is called between the tags.
            this.updates = new BACnetEncodableList<ObjectUpdate>(updates);
        }

        /// <summary>
        /// Default instance: a default DeviceInfo and an empty update list, so neither property is
        /// null.
        /// </summary>
        public DetailedUpdate()
        {
            device = new DeviceInfo();
            updates = new BACnetEncodableList<ObjectUpdate>();
        }

        public override bool Equals(object obj)
        {
            return Equals(obj as DetailedUpdate);
        }

        public override int GetHashCode()
        {
            // Multiplication binds before XOR: with a device hash of 2 and a list hash of 5 the
            // result is 794 ^ 5 = 799, and the product wraps on overflow in the default unchecked
            // context.
            return Device.GetHashCode() * 397 ^ Updates.GetHashCode();
        }

        public bool Equals(DetailedUpdate other)
        {
            if (other == null)
            {
                return false;
            }

            // Devices compare by value through DeviceInfo.Equals; object.Equals returns false if
            // exactly one list is null and otherwise defers to the list's own Equals.
            return Device.Equals(other.Device) && object.Equals(Updates, other.Updates);
        }

        public static DetailedUpdate Decode(byte[] payload)
        {
            return Decode(new BACnetReader(payload));
        }

        public static DetailedUpdate Decode(BACnetReader reader)
        {
            // The device fields sit before the tagged block, so they are read straight from the
            // reader's current position.
            DeviceInfo device = DeviceInfo.Decode(reader);

            reader.ReadOpenTag(TagObjectInfo);
            BACnetEncodableList<ObjectUpdate> updates = BACnetEncodableList<ObjectUpdate>.Decode(reader);
            reader.ReadCloseTag(TagObjectInfo);

            // A decoded BACnetEncodableList is accepted as an IList by the public constructor,
            // which applies the null checks and wraps it in a new list.
            return new DetailedUpdate(device, updates);
        }

        public byte[] Encode()
        {
            BACnetWriter writer = new BACnetWriter();
            Encode(writer);
            return writer.ToArray();
        }

        public void Encode(BACnetWriter writer)
        {
            Device.Encode(writer);

            writer.WriteOpenCS(TagObjectInfo);

            Updates.Encode(writer);

            writer.WriteCloseCS(TagObjectInfo);
        }

        public IBACnetEncoder<DetailedUpdate> GetEncoder()
        {
            return new Encoder();
        }

        /// <summary>
        /// Stateless adapter that forwards each call to DetailedUpdate's own Encode and static
        /// Decode; GetEncoder returns a fresh one on every call.
        /// </summary>
        private sealed class Encoder : IBACnetEncoder<DetailedUpdate>
        {
            public byte[] Encode(DetailedUpdate data)
            {
                return data.Encode();
            }

            public void Encode(DetailedUpdate data, BACnetWriter writer)
            {
                data.Encode(writer);
            }

            public DetailedUpdate Decode(byte[] payload)
            {
                return DetailedUpdate.Decode(payload);
            }

            public DetailedUpdate Decode(BACnetReader reader)
            {
                return DetailedUpdate.Decode(reader);
            }
        }
    }
}
