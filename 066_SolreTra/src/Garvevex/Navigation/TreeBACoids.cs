using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.Navigation
{
    /// <summary>
    ///     Responsible for transporting tree names and BACnet identifiers.
    /// </summary>
    /// <remarks>
    ///     Versioning: Introduced in Garvevex 5.1
    /// </remarks>
    public sealed class TreeBACoids:
        IBACnetEncodable<TreeBACoids>,
        IEquatable<TreeBACoids>
    {
        /// <summary>
        ///     Tag Used to send the BACNET OID List
        /// </summary>
        private const byte TagBACOidList = 0;

        /// <summary>
        /// Name of the tree
        /// </summary>
        private readonly string treeName;

        /// <summary>
        /// The list of BACnet OIDs
        /// </summary>
        private readonly ReadOnlyCollection<ObjectIdentifier> bacOids;

        /// <summary>
        ///     Constructor.
        /// </summary>
        /// <param name="treeName">Name of the tree.</param>
        /// <param name="bacOids">The ObjectIdenfiers to be included in the message.</param>
        public TreeBACoids(string treeName, IList<ObjectIdentifier> bacOids)
        {
            // A null tree name is rejected. GetHashCode and Encode use the name without checking
            // it for null.
            if(treeName == null)
                throw new ArgumentNullException("treeName");

            if(bacOids == null)
                throw new ArgumentNullException("bacOids");

            this.treeName = treeName;
            // ReadOnlyCollection wraps the caller's list without copying it. Later changes to that
            // list show through BACOids.
            this.bacOids = new ReadOnlyCollection<ObjectIdentifier>(bacOids);
        }

        /// <summary>
        ///     The name of the tree
        /// </summary>
        public string TreeName { get { return treeName; } }

        /// <summary>
        ///     The list of BACnetOIDs
        /// </summary>
        public IList<ObjectIdentifier> BACOids { get { return bacOids; } }

        /// <inheritdoc />
        public bool Equals(TreeBACoids obj)
        {
            if (obj == null) return false;
            if (ReferenceEquals(this, obj)) return true;
            // The identifier lists are compared element by element through EnumerableHelper, not
            // by reference.
            return Equals(obj.TreeName, TreeName) &&
                   EnumerableHelper.Equals(obj.BACOids, BACOids);
        }

        /// <inheritdoc />
        public override bool Equals(object obj)
        {
            if (obj == null) return false;
            if (ReferenceEquals(this, obj)) return true;
            if (obj.GetType() != typeof(TreeBACoids)) return false;
            return Equals((TreeBACoids)obj);
        }

        /// <inheritdoc />
        public override int GetHashCode()
        {
            unchecked
            {
                // The tree name is combined with the hashes of the identifiers, in list order.
                return (treeName.GetHashCode() * 397) ^ EnumerableHelper.GetHashCode(bacOids);
            }
        }

        /// <summary>
        ///     Gets an encoder for the data
        /// </summary>
        public IBACnetEncoder<TreeBACoids> GetEncoder()
        {
            return new Encoder();
        }

        /// <summary>
        ///     Encodes the data into a byte array
        /// </summary>
        /// <returns></returns>
        public byte[] Encode()
        {
            BACnetWriter writer = new BACnetWriter();
            Encode(writer);
            return writer.ToArray();
        }

        /// <summary>
        ///     Encodes the data into a BACnetWriter
        /// </summary>
        public void Encode(BACnetWriter writer)
        {
            writer.WriteStringAP(treeName);
            // The identifiers are wrapped in an opening and closing context tag 0. An empty list
            // encodes as just the tag pair, with nothing between.
            writer.WriteOpenCS(TagBACOidList);
            foreach (ObjectIdentifier oid in bacOids)
            {
                // Each identifier travels as its packed unsigned 32-bit value. FromUInt32 in
                // Decode rebuilds it.
                writer.WriteUnsignedAP(oid.ToUInt32());
            }
            writer.WriteCloseCS(TagBACOidList);
        }

        /// <summary>
        ///     Decodes the payload into TreeBACoids
        /// </summary>
        public static TreeBACoids Decode(byte[] payload)
        {
            return Decode(new BACnetReader(payload));
        }

        /// <summary>
        ///     Decodes the BACnetReader into TreeBACoids
        /// </summary>
        public static TreeBACoids Decode(BACnetReader reader)
        {
            string treeName = reader.ReadStringAP();
            List<ObjectIdentifier> oids = new List<ObjectIdentifier>();
            reader.ReadOpenTag(TagBACOidList);
            // Values are read until the matching close tag appears. The count is never sent, so
            // the closing tag is the only terminator.
            while (!reader.PeekForCloseCS(TagBACOidList))
            {
                uint u32 = reader.ReadUnsignedAP();
                oids.Add(ObjectIdentifier.FromUInt32(u32));
            }
            reader.ReadCloseTag(TagBACOidList);
            // The constructor's null checks always pass here, assuming ReadStringAP returns
            // non-null.
            return new TreeBACoids(treeName, oids);
        }

        /// <summary>
        ///     Contains all of the Encoding and Decoding logic for the data.
        /// </summary>
        private class Encoder : BACnetEncoder<TreeBACoids>
        {
            /// <inheritdoc />
            public override void Encode(TreeBACoids data, BACnetWriter writer)
            {
                data.Encode(writer);
            }

            /// <inheritdoc />
            public override TreeBACoids Decode(BACnetReader reader)
            {
                return TreeBACoids.Decode(reader);
            }
        }
    }
}
