/*
 * Holds a device identifier string and an alarm list server index, and reads or writes them as two
 * consecutive application-tagged values with no surrounding context tag. Because it carries no tag
 * of its own, it is embedded directly at the start of DetailedUpdate and SummarizedUpdate and is
 * the element type of RegisterDetailsRequest's list. The public constructor rejects null and empty
 * identifiers, and Decode goes through that constructor, so an empty string read from the wire
 * raises ArgumentOutOfRangeException instead of producing an instance.
 */
using System;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.GlobalStatusIndicator
{
    public class DeviceInfo : IBACnetEncodable<DeviceInfo>, IEquatable<DeviceInfo>
    {
        private readonly string deviceIdentifier;
        private readonly uint alarmListServerDeviceIndex;

        public string DeviceIdentifier
        {
            get { return deviceIdentifier; }
        }

        public uint AlarmListServerDeviceIndex
        {
            get { return alarmListServerDeviceIndex; }
        }

        public DeviceInfo(string deviceIdentifier, uint alarmListServerDeviceIndex)
        {
            if (deviceIdentifier == null)
            {
                throw new ArgumentNullException("deviceIdentifier");
            }

            // The empty check is kept apart from the null check so callers get
            // ArgumentNullException for null and ArgumentOutOfRangeException for an empty string.
            if (deviceIdentifier == "")
            {
                throw new ArgumentOutOfRangeException("deviceIdentifier",
                    "this parameter cannot be an empty string");
            }

            this.deviceIdentifier = deviceIdentifier;
            this.alarmListServerDeviceIndex = alarmListServerDeviceIndex;
        }

        /// <summary>
        /// The placeholder identifier keeps the non-empty rule, and alarmListServerDeviceIndex
        /// keeps the language default of 0.
        /// </summary>
        public DeviceInfo()
        {
            deviceIdentifier = "Default DeviceIdentifier";
        }

        public bool Equals(DeviceInfo other)
        {
            if (other == null)
            {
                return false;
            }

            // String != compares content ordinally, so two instances built from separately created
            // but identical strings are equal.
            if (DeviceIdentifier != other.DeviceIdentifier)
            {
                return false;
            }

            return AlarmListServerDeviceIndex == other.AlarmListServerDeviceIndex;
        }

        public override bool Equals(object other)
        {
            return Equals(other as DeviceInfo);
        }

        public override int GetHashCode()
        {
            // Combines the string hash with the index; uint.GetHashCode yields the value
            // reinterpreted as an int, so an index of 3 contributes 3 to the XOR.
            return deviceIdentifier.GetHashCode() * 397 ^ alarmListServerDeviceIndex.GetHashCode();
        }

        public static DeviceInfo Decode(byte[] payload)
        {
            return Decode(new BACnetReader(payload));
        }

        public static DeviceInfo Decode(BACnetReader reader)
        {
            // The string is read before the unsigned value, mirroring the write order in Encode.
            string deviceIdentifier = reader.ReadStringAP();
            uint alarmListServerDeviceIndex = reader.ReadUnsignedAP();
            return new DeviceInfo(deviceIdentifier, alarmListServerDeviceIndex);
        }

        public byte[] Encode()
        {
            BACnetWriter writer = new BACnetWriter();
            Encode(writer);
            return writer.ToArray();
        }

        public void Encode(BACnetWriter writer)
        {
            writer.WriteStringAP(DeviceIdentifier);
            writer.WriteUnsignedAP(AlarmListServerDeviceIndex);
        }

        public IBACnetEncoder<DeviceInfo> GetEncoder()
        {
            return new Encoder();
        }

        /// <summary>
        /// Forwards to DeviceInfo's Encode and static Decode so generic list code can handle
        /// DeviceInfo elements.
        /// </summary>
        private sealed class Encoder : IBACnetEncoder<DeviceInfo>
        {
            public byte[] Encode(DeviceInfo data)
            {
                return data.Encode();
            }

            public void Encode(DeviceInfo data, BACnetWriter writer)
            {
                data.Encode(writer);
            }

            public DeviceInfo Decode(byte[] payload)
            {
                return DeviceInfo.Decode(payload);
            }

            public DeviceInfo Decode(BACnetReader reader)
            {
                return DeviceInfo.Decode(reader);
            }
        }
    }
}
