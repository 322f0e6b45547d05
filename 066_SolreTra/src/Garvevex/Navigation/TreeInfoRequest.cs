using System;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.Navigation
{
    /// <summary>
    ///     A TreeInfo Request.
    /// </summary>
    public class TreeInfoRequest :
        IBACnetEncodable<TreeInfoRequest>,
        System.IEquatable<TreeInfoRequest>
    {
        /// <summary>
        /// The tree name
        /// </summary>
        private readonly string treeName;

        /// <summary>
        ///     Constructor.
        /// </summary>
        /// <param name="treeName">Name of the tree.</param>
        /// <exception cref="System.ArgumentNullException">treeName</exception>
        public TreeInfoRequest(string treeName)
        {
            // A null name is rejected. GetHashCode and Encode use the name without checking it for
            // null.
            if (treeName == null)
            {
                throw new ArgumentNullException("treeName");
            }
            this.treeName = treeName;
        }

        /// <summary>
        ///     The name of the tree to request information on.
        /// </summary>
        public string TreeName
        {
            get { return treeName; }
        }

        /// <inheritdoc />
        public bool Equals(TreeInfoRequest obj)
        {
            if (obj == null) return false;
            if (ReferenceEquals(this, obj)) return true;
            // This is ordinal string equality through object.Equals, so names that differ only in
            // case are not equal.
            return Equals(obj.treeName, treeName);
        }

        /// <inheritdoc />
        public override bool Equals(object obj)
        {
            if (obj == null) return false;
            if (ReferenceEquals(this, obj)) return true;
            if (obj.GetType() != typeof(TreeInfoRequest)) return false;
            return Equals((TreeInfoRequest)obj);
        }

        /// <inheritdoc />
        public override int GetHashCode()
        {
            return treeName.GetHashCode();
        }

        /// <inheritdoc />
        public IBACnetEncoder<TreeInfoRequest> GetEncoder()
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
            // The request body is just the application-tagged string, with no surrounding context
            // tag. Decode reads exactly one string back.
            writer.WriteStringAP(treeName);
        }

        /// <summary>
        ///     Decodes the payload into a TreeInfoRequest
        /// </summary>
        public static TreeInfoRequest Decode(byte[] payload)
        {
            return Decode(new BACnetReader(payload));
        }

        /// <summary>
        ///     Decodes the BACnetReader into a TreeInfoRequest
        /// </summary>
        public static TreeInfoRequest Decode(BACnetReader reader)
        {
            // If the decoded string were null, the constructor would throw ArgumentNullException
            // instead of returning a request.
            return new TreeInfoRequest(reader.ReadStringAP());
        }

        /// <summary>
        ///     Contains all of the encoding and decoding logic for the request
        /// </summary>
        private class Encoder : BACnetEncoder<TreeInfoRequest>
        {
            /// <inheritdoc />
            public override void Encode(TreeInfoRequest data, BACnetWriter writer)
            {
                data.Encode(writer);
            }

            /// <inheritdoc />
            public override TreeInfoRequest Decode(BACnetReader reader)
            {
                return TreeInfoRequest.Decode(reader);
            }
        }
    }
}
