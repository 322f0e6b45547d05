using System;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.Navigation
{
    /// <summary>
    /// Class TreeRequest.
    /// </summary>
    public class TreeRequest : IBACnetEncodable<TreeRequest>, IEquatable<TreeRequest>
    {
        /// <summary>
        /// Never null, because the constructor enforces it. Equals and GetHashCode depend on that.
        /// </summary>
        private readonly string treeName;

        /// <summary>
        /// Initializes a new instance of the <see cref="TreeRequest"/> class.
        /// </summary>
        /// <param name="treeName">The tree name.</param>
        public TreeRequest(string treeName)
        {
            if (treeName == null)
            {
                throw new ArgumentNullException("treeName");
            }

            this.treeName = treeName;
        }

        /// <summary>
        /// Gets the name of the tree.
        /// </summary>
        /// <value>The name of the tree.</value>
        public string TreeName
        {
            get { return treeName; }
        }

        /// <summary>
        /// Gets the encoder.
        /// </summary>
        /// <returns>IBACnetEncoder{TreeRequest}.</returns>
        public IBACnetEncoder<TreeRequest> GetEncoder()
        {
            return new Encoder();
        }

        /// <summary>
        /// Encodes the request.
        /// </summary>
        /// <returns>byte[][].</returns>
        public byte[] Encode()
        {
            BACnetWriter writer = new BACnetWriter();
            Encode(writer);
            return writer.ToArray();
        }

        /// <summary>
        /// Encodes the specified writer.
        /// </summary>
        /// <param name="writer">The writer.</param>
        public void Encode(BACnetWriter writer)
        {
            // The whole payload is the tree name as one application-tagged string. No tag marks
            // the request type.
            writer.WriteStringAP(treeName);
        }

        /// <summary>
        /// Decodes the specified payload.
        /// </summary>
        /// <param name="payload">The payload.</param>
        /// <returns>TreeRequest.</returns>
        public static TreeRequest Decode(byte[] payload)
        {
            return Decode(new BACnetReader(payload));
        }

        /// <summary>
        /// Decodes the specified reader.
        /// </summary>
        /// <param name="reader">The reader.</param>
        /// <returns>TreeRequest.</returns>
        public static TreeRequest Decode(BACnetReader reader)
        {
            // Reads only the single string, so any bytes after it stay in the reader. A null from
            // the reader is rejected by the constructor.
            return new TreeRequest(reader.ReadStringAP());
        }

        /// <summary>
        /// Indicates whether the current object is equal to another object of the same
        /// type.
        /// </summary>
        /// <param name="obj">An object to compare with this object.</param>
        /// <returns>
        /// true if the current object is equal to the <paramref name="other" /> parameter;
        /// otherwise, false.
        /// </returns>
        public bool Equals(TreeRequest obj)
        {
            if (obj == null)
            {
                return false;
            }

            if (ReferenceEquals(this, obj))
            {
                return true;
            }

            // String equality here is ordinal and case-sensitive, so names that differ only in
            // case make different requests.
            return Object.Equals(obj.treeName, treeName);
        }

        /// <summary>
        /// Determines whether the specified <see cref="System.Object" />, is equal to this instance.
        /// </summary>
        /// <param name="obj">The <see cref="System.Object" /> to compare with this instance.</param>
        /// <returns><c>true</c> if the specified <see cref="System.Object" /> is equal to this instance; otherwise, <c>false</c>.</returns>
        public override bool Equals(object obj)
        {
            if (obj == null)
            {
                return false;
            }

            if (ReferenceEquals(this, obj))
            {
                return true;
            }

            // Exact type match: a subclass instance never equals a TreeRequest.
            if (obj.GetType() != typeof(TreeRequest))
            {
                return false;
            }

            return Equals((TreeRequest)obj);
        }

        /// <summary>
        /// Returns a hash code for this instance.
        /// </summary>
        /// <returns>A hash code for this instance, suitable for use in hashing algorithms and data structures like a hash table.</returns>
        public override int GetHashCode()
        {
            return treeName.GetHashCode();
        }

        /// <summary>
        /// Class TreeRequestEncoder.
        /// </summary>
        private class Encoder : BACnetEncoder<TreeRequest>
        {
            /// <summary>
            /// Encodes the specified data.
            /// </summary>
            /// <param name="data">The data.</param>
            /// <param name="writer">The writer.</param>
            public override void Encode(TreeRequest data, BACnetWriter writer)
            {
                data.Encode(writer);
            }

            /// <summary>
            /// Decodes the specified reader.
            /// </summary>
            /// <param name="reader">The reader.</param>
            /// <returns>TreeRequest.</returns>
            public override TreeRequest Decode(BACnetReader reader)
            {
                return TreeRequest.Decode(reader);
            }
        }
    }
}
