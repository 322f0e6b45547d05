/*
 * Carries a list of SummarizedUpdate entries, each a device plus its summarized status values,
 * inside context tag 0. Encode writes open tag 0, the list, then close tag 0; Decode reads those
 * parts in the same order from one shared reader and rebuilds the request through the constructor,
 * which rejects a null list. There is no parameterless constructor, so every instance starts from
 * a supplied or decoded list.
 */
using System;
using System.Collections.Generic;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.GlobalStatusIndicator
{
    public class SummarizedAlarmListUpdateRequest : IBACnetEncodable<SummarizedAlarmListUpdateRequest>, IEquatable<SummarizedAlarmListUpdateRequest>
    {
        /// <summary>
        /// Both Encode and Decode read this constant, so the opening and closing tags always use
        /// the same number.
        /// </summary>
        private const byte TagSummarizedInfo = 0;
        private readonly BACnetEncodableList<SummarizedUpdate> summarizedUpdates;

        public BACnetEncodableList<SummarizedUpdate> SummarizedUpdates
        {
            get { return summarizedUpdates; }
        }

        public SummarizedAlarmListUpdateRequest(IList<SummarizedUpdate> summarizedInformationList)
        {
            if (summarizedInformationList == null)
            {
                throw new ArgumentNullException("summarizedInformationList");
            }

            // Wrapping in BACnetEncodableList gives the property the list type whose Encode is
            // called between the tags.
            summarizedUpdates = new BACnetEncodableList<SummarizedUpdate>(summarizedInformationList);
        }

        public override bool Equals(object obj)
        {
            return Equals(obj as SummarizedAlarmListUpdateRequest);
        }

        public override int GetHashCode()
        {
            // Hashing and equality both delegate to the list, so two requests compare exactly as
            // their lists compare.
            return summarizedUpdates.GetHashCode();
        }

        public bool Equals(SummarizedAlarmListUpdateRequest other)
        {
            if (other == null)
            {
                return false;
            }

            return SummarizedUpdates.Equals(other.SummarizedUpdates);
        }

        public static SummarizedAlarmListUpdateRequest Decode(byte[] payload)
        {
            return Decode(new BACnetReader(payload));
        }

        public static SummarizedAlarmListUpdateRequest Decode(BACnetReader reader)
        {
            // The reader must be positioned at open tag 0; the list decode runs from just after
            // it, and the close tag is consumed last.
            reader.ReadOpenTag(TagSummarizedInfo);
            BACnetEncodableList<SummarizedUpdate> summarizedUpdates
                = BACnetEncodableList<SummarizedUpdate>.Decode(reader);
            reader.ReadCloseTag(TagSummarizedInfo);

            // A decoded BACnetEncodableList is accepted as an IList by the constructor and wrapped
            // again.
            return new SummarizedAlarmListUpdateRequest(summarizedUpdates);
        }

        public byte[] Encode()
        {
            BACnetWriter writer = new BACnetWriter();
            Encode(writer);
            return writer.ToArray();
        }

        public void Encode(BACnetWriter writer)
        {
            // The same three-step order as Decode: open tag, list, close tag.
            writer.WriteOpenCS(TagSummarizedInfo);
            SummarizedUpdates.Encode(writer);
            writer.WriteCloseCS(TagSummarizedInfo);
        }

        public IBACnetEncoder<SummarizedAlarmListUpdateRequest> GetEncoder()
        {
            return new Encoder();
        }

        /// <summary>
        /// Forwards to the request's Encode and static Decode.
        /// </summary>
        private sealed class Encoder : IBACnetEncoder<SummarizedAlarmListUpdateRequest>
        {
            public byte[] Encode(SummarizedAlarmListUpdateRequest data)
            {
                return data.Encode();
            }

            public void Encode(SummarizedAlarmListUpdateRequest data, BACnetWriter writer)
            {
                data.Encode(writer);
            }

            public SummarizedAlarmListUpdateRequest Decode(byte[] payload)
            {
                return SummarizedAlarmListUpdateRequest.Decode(payload);
            }

            public SummarizedAlarmListUpdateRequest Decode(BACnetReader reader)
            {
                return SummarizedAlarmListUpdateRequest.Decode(reader);
            }
        }
    }
}
