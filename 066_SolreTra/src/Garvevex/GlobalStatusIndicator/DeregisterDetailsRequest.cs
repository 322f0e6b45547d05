/*
 * Represents a request carrying a list of DeviceInfo entries and converts it to and from BACnet
 * bytes. Encoding writes an opening marker with context tag 0, then the encoded list, then the
 * closing marker with the same tag. Decoding reads the same three parts in the same order, so the
 * two sides must change together. Equality and hashing both use the list. The nested Encoder only
 * forwards to the public Encode and Decode members, so generic code can work through
 * IBACnetEncoder.
 */
using System;
using System.Collections.Generic;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.GlobalStatusIndicator
{
    public class DeregisterDetailsRequest : IBACnetEncodable<DeregisterDetailsRequest>, IEquatable<DeregisterDetailsRequest>
    {
        /// <summary>
        /// Context tag number for both the opening and the closing marker around the list; Encode
        /// and Decode must use the same value.
        /// </summary>
        private const Byte TagDeviceInfo = 0;

        private readonly BACnetEncodableList<DeviceInfo> deviceInformationList;
        public BACnetEncodableList<DeviceInfo> DeviceInformationList
        {
            get { return deviceInformationList; }
        }

        public DeregisterDetailsRequest(IList<DeviceInfo> deviceInformationList)
        {
            // A null list is rejected here, so the field is never null afterwards and Equals and
            // GetHashCode can use it without checks.
            if (deviceInformationList == null) throw new ArgumentNullException("deviceInformationList");

            this.deviceInformationList = new BACnetEncodableList<DeviceInfo>(deviceInformationList);
        }

        public override bool Equals(object obj)
        {
            // A non-matching type becomes null through 'as', which the typed overload turns into
            // false.
            return obj != null && Equals(obj as DeregisterDetailsRequest);
        }

        public override int GetHashCode()
        {
            return deviceInformationList.GetHashCode();
        }

        public bool Equals(DeregisterDetailsRequest other)
        {
            return other != null && DeviceInformationList.Equals(other.DeviceInformationList);
        }

        public static DeregisterDetailsRequest Decode(byte[] payload)
        {
            return Decode(new BACnetReader(payload));
        }

        public static DeregisterDetailsRequest Decode(BACnetReader reader)
        {
            // The opening marker is read first, the list between the markers, then the closing
            // marker, mirroring the order Encode writes them.
            reader.ReadOpenTag(TagDeviceInfo);

            var deviceInformationList = BACnetEncodableList<DeviceInfo>.Decode(reader);
            reader.ReadCloseTag(TagDeviceInfo);

            return new DeregisterDetailsRequest(deviceInformationList);
        }

        public byte[] Encode()
        {
            var message = new BACnetWriter();
            Encode(message);
            return message.ToArray();
        }

        public void Encode(BACnetWriter writer)
        {
            writer.WriteOpenCS(TagDeviceInfo);
            DeviceInformationList.Encode(writer);
            writer.WriteCloseCS(TagDeviceInfo);
        }

        public IBACnetEncoder<DeregisterDetailsRequest> GetEncoder()
        {
            return new Encoder();
        }

        /// <summary>
        /// Holds no state and only forwards calls; GetEncoder returns a new one on each call.
        /// </summary>
        private sealed class Encoder : IBACnetEncoder<DeregisterDetailsRequest>
        {
            public byte[] Encode(DeregisterDetailsRequest data)
            {
                return data.Encode();
            }

            public void Encode(DeregisterDetailsRequest data, BACnetWriter writer)
            {
                data.Encode(writer);
            }

            public DeregisterDetailsRequest Decode(byte[] payload)
            {
                return DeregisterDetailsRequest.Decode(payload);
            }

            public DeregisterDetailsRequest Decode(BACnetReader reader)
            {
                return DeregisterDetailsRequest.Decode(reader);
            }
        }
    }
}
