using System;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.Navigation
{
    /// <summary>
    ///     The reply to the Navigation TreeInfoRequest
    /// </summary>
    public class TreeInfoReply :
        IEquatable<TreeInfoReply>,
        IBACnetEncodable<TreeInfoReply>
    {
        /// <summary>
        ///     Tag used for sending tree details
        /// </summary>
        private const byte TagData = 0;

        /// <summary>
        /// The identifier
        /// </summary>
        private readonly TreeIdentifier treeIdentifier;

        /// <summary>
        ///     Constructor. Builds the reply from a tree identifier.
        /// </summary>
        /// <param name="id"></param>
        public TreeInfoReply(TreeIdentifier id)
        {
            if (id == null)
                throw new ArgumentNullException("id");

            // The identifier is stored without copying. Equality and hashing both delegate to it.
            treeIdentifier = id;
        }

        /// <summary>
        ///     The TreeIdentifier contained in this instance.
        /// </summary>
        public TreeIdentifier TreeIdentifier { get { return treeIdentifier; } }

        /// <inheritdoc />
        public bool Equals(TreeInfoReply other)
        {
            if (other == null)
                return false;
            if (ReferenceEquals(this, other)) return true;
            // Equality depends entirely on TreeIdentifier.Equals, which must be consistent with
            // its GetHashCode.
            return other.treeIdentifier.Equals(treeIdentifier);
        }

        /// <inheritdoc />
        public override bool Equals(object obj)
        {
            if (obj == null)
                return false;
            if (ReferenceEquals(this, obj))
                return true;
            if (obj.GetType() != typeof(TreeInfoReply)) return false;
            return Equals((TreeInfoReply)obj);
        }

        /// <inheritdoc />
        public override int GetHashCode()
        {
            return treeIdentifier.GetHashCode();
        }

        /// <inheritdoc />
        public IBACnetEncoder<TreeInfoReply> GetEncoder()
        {
            return new Encoder();
        }

        /// <inheritdoc />
        public byte[] Encode()
        {
            BACnetWriter writer = new BACnetWriter();
            Encode(writer);
            return writer.ToArray();
        }

        /// <inheritdoc />
        public void Encode(BACnetWriter writer)
        {
            // The nested identifier is framed by context tag 0. This lets its own encoding be read
            // without knowing its length.
            writer.WriteOpenCS(TagData);
            treeIdentifier.Encode(writer);
            writer.WriteCloseCS(TagData);
        }

        /// <summary>
        ///     Decodes an encoded Reply
        /// </summary>
        /// <param name="payload"></param>
        /// <returns></returns>
        /// <exception cref="BACnetException"></exception>
        public static TreeInfoReply Decode(byte[] payload)
        {
            return Decode(new BACnetReader(payload));
        }

        /// <summary>
        ///     Decodes the sent data into a Reply
        /// </summary>
        /// <param name="reader"></param>
        /// <returns></returns>
        /// <exception cref="BACnetException"></exception>
        public static TreeInfoReply Decode(BACnetReader reader)
        {
            // The tag must be read before the identifier and closed after it, mirroring Encode, or
            // the reader would be misaligned.
            reader.ReadOpenTag(TagData);
            TreeIdentifier ti = TreeIdentifier.Decode(reader);
            reader.ReadCloseTag(TagData);
            return new TreeInfoReply(ti);
        }

        /// <summary>
        /// This adapter only forwards to the instance Encode and static Decode, so there is a
        /// single implementation of the format.
        /// </summary>
        private class Encoder : BACnetEncoder<TreeInfoReply>
        {
            /// <inheritdoc />
            public override void Encode(TreeInfoReply data, BACnetWriter writer)
            {
                data.Encode(writer);
            }

            /// <inheritdoc />
            public override TreeInfoReply Decode(BACnetReader reader)
            {
                return TreeInfoReply.Decode(reader);
            }
        }
    }
}
