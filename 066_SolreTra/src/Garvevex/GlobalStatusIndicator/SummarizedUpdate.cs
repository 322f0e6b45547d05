/*
 * Pairs a DeviceInfo with a sequence of summarized status numbers and converts them to and from
 * BACnet bytes. Encode writes the device fields untagged, opens context tag 1, writes each status
 * as an enumerated value and closes tag 1. Decode reads the device, then collects enumerated
 * values until a peek shows the closing tag 1. The statuses are held in a ReadOnlyCollection that
 * wraps the given list rather than copying it, so later changes to the caller's list show through
 * the property.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.GlobalStatusIndicator
{
    public class SummarizedUpdate : IBACnetEncodable<SummarizedUpdate>, IEquatable<SummarizedUpdate>
    {
        /// <summary>
        /// Tag 1 brackets the status values; the decode loop stops on the closing form of this same
        /// tag.
        /// </summary>
        private const byte TagSummarizedAlarmStates = 1;
        private readonly DeviceInfo device;
        private readonly ReadOnlyCollection<uint> summarizedStatuses;

        public DeviceInfo Device
        {
            get { return device; }
        }

        public ReadOnlyCollection<uint> SummarizedStatuses
        {
            get { return summarizedStatuses; }
        }

        public SummarizedUpdate(DeviceInfo device, IList<uint> summarizedStates)
        {
            if (device == null)
            {
                throw new ArgumentNullException("device");
            }

            if (summarizedStates == null)
            {
                throw new ArgumentNullException("summarizedStates");
            }

            this.device = device;
            // ReadOnlyCollection keeps a reference to summarizedStates instead of a copy, so the
            // caller's list and this property stay linked.
            summarizedStatuses = new ReadOnlyCollection<uint>(summarizedStates);
        }

        public SummarizedUpdate()
        {
            device = new DeviceInfo();
            // A zero-length array gives the default device an empty, non-null status collection.
            summarizedStatuses = new ReadOnlyCollection<uint>(new uint[0]);
        }

        public override bool Equals(object obj)
        {
            return Equals(obj as SummarizedUpdate);
        }

        public override int GetHashCode()
        {
            // Only the status count enters the hash, not the values, which stays consistent with
            // Equals because equal sequences always have equal counts; for the same device,
            // statuses [1, 2] and [3, 4] hash alike.
            return device.GetHashCode() * 397 ^ summarizedStatuses.Count.GetHashCode();
        }

        public bool Equals(SummarizedUpdate other)
        {
            if (other == null)
            {
                return false;
            }

            return Device.Equals(other.Device) && EnumerableHelper.Equals(SummarizedStatuses, other.SummarizedStatuses);
        }

        public static SummarizedUpdate Decode(byte[] payload)
        {
            return Decode(new BACnetReader(payload));
        }

        public static SummarizedUpdate Decode(BACnetReader reader)
        {
            DeviceInfo device = DeviceInfo.Decode(reader);

            // A growable List collects the statuses during the scan; the constructor then wraps
            // it.
            IList<uint> summarizedStatuses = new List<uint>();
            reader.ReadOpenTag(TagSummarizedAlarmStates);
            // The peek does not consume: for statuses [0, 2] the loop reads 0, reads 2, then sees
            // close tag 1 and stops; with no statuses it stops at once and the list stays empty.
            while (!reader.PeekForCloseCS(TagSummarizedAlarmStates))
            {
                summarizedStatuses.Add(reader.ReadEnumAP());
            }
            // The loop only peeked at the close tag, so it is consumed here to leave the reader
            // after this block.
            reader.ReadCloseTag(TagSummarizedAlarmStates);

            return new SummarizedUpdate(device, summarizedStatuses);
        }

        public byte[] Encode()
        {
            BACnetWriter writer = new BACnetWriter();
            Encode(writer);
            return writer.ToArray();
        }

        public void Encode(BACnetWriter writer)
        {
            device.Encode(writer);

            writer.WriteOpenCS(TagSummarizedAlarmStates);
            // Each status is written as its own enumerated value in list order, which is the order
            // the decode loop reads them back.
            foreach (uint status in summarizedStatuses)
            {
                writer.WriteEnumAP(status);
            }
            writer.WriteCloseCS(TagSummarizedAlarmStates);
        }

        public IBACnetEncoder<SummarizedUpdate> GetEncoder()
        {
            return new Encoder();
        }

        /// <summary>
        /// Forwards to SummarizedUpdate's Encode and static Decode.
        /// </summary>
        private sealed class Encoder : IBACnetEncoder<SummarizedUpdate>
        {
            public byte[] Encode(SummarizedUpdate data)
            {
                return data.Encode();
            }

            public void Encode(SummarizedUpdate data, BACnetWriter writer)
            {
                data.Encode(writer);
            }

            public SummarizedUpdate Decode(byte[] payload)
            {
                return SummarizedUpdate.Decode(payload);
            }

            public SummarizedUpdate Decode(BACnetReader reader)
            {
                return SummarizedUpdate.Decode(reader);
            }
        }
    }
}
