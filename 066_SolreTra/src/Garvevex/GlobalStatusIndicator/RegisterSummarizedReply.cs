/*
 * Wraps a list of SummarizedUpdate entries in context tag 0 and converts it to and from BACnet
 * bytes. Its layout and code match SummarizedAlarmListUpdateRequest, so bytes written by either
 * type decode as the other, and which one a payload is has to be known from outside the payload.
 * Decode reads open tag 0, the list, then close tag 0 and passes the result back through the
 * null-checking constructor.
 */
using System;
using System.Collections.Generic;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.GlobalStatusIndicator
{
    public class RegisterSummarizedReply : IBACnetEncodable<RegisterSummarizedReply>, IEquatable<RegisterSummarizedReply>
    {
        private readonly BACnetEncodableList<SummarizedUpdate> summarizedUpdates;
        /// <summary>
        /// Each SummarizedUpdate inside uses its own tag 1 for its status values, so an encoded
        /// reply nests tag 1 blocks inside this tag 0 block.
        /// </summary>
        private const byte TagSummarizedInfo = 0;

        public BACnetEncodableList<SummarizedUpdate> SummarizedUpdates
        {
            get { return summarizedUpdates; }
        }

        public RegisterSummarizedReply(IList<SummarizedUpdate> summarizedInformationList)
        {
            if (summarizedInformationList == null)
            {
                throw new ArgumentNullException("summarizedInformationList");
            }

            // A null list is rejected; otherwise it is placed in a BACnetEncodableList that
            // Encode, Equals and GetHashCode all use.
            summarizedUpdates = new BACnetEncodableList<SummarizedUpdate>(summarizedInformationList);
        }

        public override bool Equals(object obj)
        {
            return Equals(obj as RegisterSummarizedReply);
        }

        public bool Equals(RegisterSummarizedReply other)
        {
            if (other == null)
            {
                return false;
            }

            // The field is never null after construction, so calling Equals on it cannot fail; the
            // result is whatever the list's Equals reports.
            return SummarizedUpdates.Equals(other.SummarizedUpdates);
        }

        public override int GetHashCode()
        {
            return summarizedUpdates.GetHashCode();
        }

        public static RegisterSummarizedReply Decode(byte[] payload)
        {
            return Decode(new BACnetReader(payload));
        }

        public static RegisterSummarizedReply Decode(BACnetReader reader)
        {
            reader.ReadOpenTag(TagSummarizedInfo);
            BACnetEncodableList<SummarizedUpdate> summarizedUpdates =
                BACnetEncodableList<SummarizedUpdate>.Decode(reader);
            reader.ReadCloseTag(TagSummarizedInfo);

            return new RegisterSummarizedReply(summarizedUpdates);
        }

        public byte[] Encode()
        {
            BACnetWriter writer = new BACnetWriter();
            Encode(writer);
            return writer.ToArray();
        }
        /// <summary>
        /// Appends to the caller's writer without resetting it, so a reply can follow other data in
        /// the same buffer.
        /// </summary>
        public void Encode(BACnetWriter writer)
        {
            writer.WriteOpenCS(TagSummarizedInfo);
            SummarizedUpdates.Encode(writer);
            writer.WriteCloseCS(TagSummarizedInfo);
        }

        public IBACnetEncoder<RegisterSummarizedReply> GetEncoder()
        {
            return new Encoder();
        }

        /// <summary>
        /// Forwards to the reply's Encode and static Decode.
        /// </summary>
        private sealed class Encoder : IBACnetEncoder<RegisterSummarizedReply>
        {
            public byte[] Encode(RegisterSummarizedReply data)
            {
                return data.Encode();
            }

            public void Encode(RegisterSummarizedReply data, BACnetWriter writer)
            {
                data.Encode(writer);
            }

            public RegisterSummarizedReply Decode(byte[] payload)
            {
                return RegisterSummarizedReply.Decode(payload);
            }

            public RegisterSummarizedReply Decode(BACnetReader reader)
            {
                return RegisterSummarizedReply.Decode(reader);
            }
        }
    }
}
