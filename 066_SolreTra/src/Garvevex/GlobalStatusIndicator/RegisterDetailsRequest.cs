/*
 * Carries a list of DeviceInfo entries inside context tag 0 and converts it to and from BACnet
 * bytes. The layout is open tag 0, each DeviceInfo's string and unsigned value in turn, then close
 * tag 0, and Decode must consume those parts in the same order. The constructor rejects a null
 * list and wraps the given one in a BACnetEncodableList, which is also what Encode writes and what
 * Equals and GetHashCode delegate to.
 */
using System;
using System.Collections.Generic;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.GlobalStatusIndicator
{
    public class RegisterDetailsRequest : IBACnetEncodable<RegisterDetailsRequest>, IEquatable<RegisterDetailsRequest>
    {
        /// <summary>
        /// RegisterDetailsReply uses the same outer tag number, so the outer tag alone does not
        /// tell this request from that reply; only the element layout inside differs.
        /// </summary>
        private const byte TagDeviceInfo = 0;
        private readonly BACnetEncodableList<DeviceInfo> deviceInformationList;

        public BACnetEncodableList<DeviceInfo> DeviceInformationList
        {
            get { return deviceInformationList; }
        }

        public RegisterDetailsRequest(IList<DeviceInfo> deviceInformationList)
        {
            if (deviceInformationList == null)
            {
                throw new ArgumentNullException("deviceInformationList");
            }

            // Decode passes a BACnetEncodableList here, which is accepted as an IList and wrapped
            // again in a new list.
            this.deviceInformationList = new BACnetEncodableList<DeviceInfo>(deviceInformationList);
        }

        public override bool Equals(object obj)
        {
            return Equals(obj as RegisterDetailsRequest);
        }

        public override int GetHashCode()
        {
            return deviceInformationList.GetHashCode();
        }

        public bool Equals(RegisterDetailsRequest other)
        {
            if (other == null)
            {
                return false;
            }

            return DeviceInformationList.Equals(other.DeviceInformationList);
        }

        public static RegisterDetailsRequest Decode(byte[] payload)
        {
            return Decode(new BACnetReader(payload));
        }

        public static RegisterDetailsRequest Decode(BACnetReader reader)
        {
            reader.ReadOpenTag(TagDeviceInfo);
            BACnetEncodableList<DeviceInfo> deviceInformationList = BACnetEncodableList<DeviceInfo>.Decode(reader);
            reader.ReadCloseTag(TagDeviceInfo);

            // Going through the constructor reapplies the null check to the decoded list.
            return new RegisterDetailsRequest(deviceInformationList);
        }

        public byte[] Encode()
        {
            BACnetWriter writer = new BACnetWriter();
            Encode(writer);
            return writer.ToArray();
        }

        public void Encode(BACnetWriter writer)
        {
            // Open tag, list, close tag must stay in this order to match Decode.
            writer.WriteOpenCS(TagDeviceInfo);
            DeviceInformationList.Encode(writer);
            writer.WriteCloseCS(TagDeviceInfo);
        }

        public IBACnetEncoder<RegisterDetailsRequest> GetEncoder()
        {
            return new Encoder();
        }

        /// <summary>
        /// Forwards to the request's Encode and static Decode.
        /// </summary>
        private sealed class Encoder : IBACnetEncoder<RegisterDetailsRequest>
        {
            public byte[] Encode(RegisterDetailsRequest data)
            {
                return data.Encode();
            }

            public void Encode(RegisterDetailsRequest data, BACnetWriter writer)
            {
                data.Encode(writer);
            }

            public RegisterDetailsRequest Decode(byte[] payload)
            {
                return RegisterDetailsRequest.Decode(payload);
            }

            public RegisterDetailsRequest Decode(BACnetReader reader)
            {
                return RegisterDetailsRequest.Decode(reader);
            }
        }
    }
}
