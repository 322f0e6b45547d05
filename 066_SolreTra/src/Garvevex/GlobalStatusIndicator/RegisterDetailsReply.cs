/*
 * Wraps a list of DetailedUpdate entries in context tag 0 and converts it to and from BACnet
 * bytes. Encode writes open tag 0, the list, then close tag 0; Decode reads those three parts in
 * the same order and rebuilds the reply through the public constructor. There is no parameterless
 * constructor, so an instance always starts from a caller-supplied or decoded list.
 */
using System;
using System.Collections.Generic;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.GlobalStatusIndicator
{
    public class RegisterDetailsReply : IBACnetEncodable<RegisterDetailsReply>, IEquatable<RegisterDetailsReply>
    {
        /// <summary>
        /// Each nesting level has its own context tag, so a reply holding one update carries
        /// DetailedUpdate's tag 1 block inside this tag 0 block.
        /// </summary>
        private const byte TagDetailedUpdates = 0;
        private readonly BACnetEncodableList<DetailedUpdate> detailedUpdates;

        public BACnetEncodableList<DetailedUpdate> DetailedUpdates
        {
            get { return detailedUpdates; }
        }

        public RegisterDetailsReply(IList<DetailedUpdate> detailedInformationList)
        {
            if (detailedInformationList == null)
            {
                throw new ArgumentNullException("detailedInformationList");
            }

            // Only null is rejected; an empty list is accepted.
            detailedUpdates = new BACnetEncodableList<DetailedUpdate>(detailedInformationList);
        }

        public override bool Equals(object obj)
        {
            return Equals(obj as RegisterDetailsReply);
        }

        public override int GetHashCode()
        {
            // Hashing and equality are both delegated to the BACnetEncodableList, so two replies
            // compare exactly as their lists compare.
            return detailedUpdates.GetHashCode();
        }

        public bool Equals(RegisterDetailsReply other)
        {
            if (other == null)
            {
                return false;
            }

            return DetailedUpdates.Equals(other.DetailedUpdates);
        }

        public static RegisterDetailsReply Decode(byte[] payload)
        {
            return Decode(new BACnetReader(payload));
        }

        public static RegisterDetailsReply Decode(BACnetReader reader)
        {
            reader.ReadOpenTag(TagDetailedUpdates);
            // The list decode starts just after open tag 0 has been consumed, and the close tag is
            // read only after it returns.
            BACnetEncodableList<DetailedUpdate> detailedUpdates = BACnetEncodableList<DetailedUpdate>.Decode(reader);
            reader.ReadCloseTag(TagDetailedUpdates);

            return new RegisterDetailsReply(detailedUpdates);
        }

        public byte[] Encode()
        {
            BACnetWriter writer = new BACnetWriter();
            Encode(writer);
            return writer.ToArray();
        }

        public void Encode(BACnetWriter writer)
        {
            writer.WriteOpenCS(TagDetailedUpdates);
            DetailedUpdates.Encode(writer);
            writer.WriteCloseCS(TagDetailedUpdates);
        }

        public IBACnetEncoder<RegisterDetailsReply> GetEncoder()
        {
            return new Encoder();
        }

        /// <summary>
        /// Forwards to the reply's Encode and static Decode.
        /// </summary>
        private sealed class Encoder : IBACnetEncoder<RegisterDetailsReply>
        {
            public byte[] Encode(RegisterDetailsReply data)
            {
                return data.Encode();
            }

            public void Encode(RegisterDetailsReply data, BACnetWriter writer)
            {
                data.Encode(writer);
            }

            public RegisterDetailsReply Decode(byte[] payload)
            {
                return RegisterDetailsReply.Decode(payload);
            }

            public RegisterDetailsReply Decode(BACnetReader reader)
            {
                return RegisterDetailsReply.Decode(reader);
            }
        }
    }
}
