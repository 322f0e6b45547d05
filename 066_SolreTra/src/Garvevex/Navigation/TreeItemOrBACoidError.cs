using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;

using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.Navigation
{
    /// <summary>
    /// Encapsulates a tree name and items or BACoid errors relating to that tree
    /// </summary>
    public sealed class TreeItemOrBACoidError : IEquatable<TreeItemOrBACoidError>, IBACnetEncodable<TreeItemOrBACoidError>
    {
        private readonly string treeName;
        private readonly ReadOnlyCollection<DataOrError<Item, BACoidError>> items;

        /// <summary>
        /// Constructor to create a new instance
        /// </summary>
        /// <param name="treeName">The name of the tree that the items contained by this class refer to.</param>
        /// <param name="items">The list of items / item errors relating to the treeName.</param>
        public TreeItemOrBACoidError(string treeName, IList<DataOrError<Item, BACoidError>> items)
        {
            if (treeName == null)
            {
                throw new ArgumentNullException("treeName");
            }

            this.treeName = treeName;
            // ReadOnlyCollection wraps the caller's list rather than copying it, so later changes
            // to that list show through here. A null list makes ReadOnlyCollection throw
            // ArgumentNullException.
            this.items = new ReadOnlyCollection<DataOrError<Item, BACoidError>>(items);
        }

        /// <summary>
        /// The name of the tree the items refer to.
        /// </summary>
        public string TreeName
        {
            get { return treeName; }
        }

        /// <summary>
        /// The collection of items and errors.
        /// </summary>
        public ReadOnlyCollection<DataOrError<Item, BACoidError>> Items
        {
            get { return items; }
        }

        /// <summary>
        /// Indicates whether the specified <see cref="TreeItemOrBACoidError"/> is equal to this instance.
        /// </summary>
        /// <param name="other">The other reference.</param>
        /// <returns>
        /// true if the specified object is equal to this instance; otherwise, false.
        /// </returns>
        public bool Equals(TreeItemOrBACoidError other)
        {
            if (other == null)
            {
                return false;
            }

            // treeName is never null because the constructor rejects it. The string comparison is
            // ordinal and case-sensitive.
            return treeName.Equals(other.treeName) && EnumerableHelper.Equals(items, other.items);
        }

        /// <summary>
        /// Indicates whether this instance and a specified object are equal.
        /// </summary>
        /// <param name="obj">Another object to compare to.</param>
        /// <returns>
        /// true if obj and this instance are the same type and represent the same value; otherwise, false.
        /// </returns>
        public override bool Equals(object obj)
        {
            // The class is sealed, so this test accepts exactly this type and no subclass.
            if (!(obj is TreeItemOrBACoidError))
            {
                return false;
            }

            return Equals((TreeItemOrBACoidError)obj);
        }

        /// <summary>
        /// Returns the hash code of this instance.
        /// </summary>
        /// <returns>
        /// A 32-bit signed integer that is the hash code for this instance.
        /// </returns>
        public override int GetHashCode()
        {
            // Built from the same two parts that Equals compares, so equal instances hash alike.
            return treeName.GetHashCode() * 397 ^ EnumerableHelper.GetHashCode(items);
        }

        /// <summary>
        /// Encodes to byte UTF-8.
        /// </summary>
        /// <returns>
        /// The byte UTF-8.
        /// </returns>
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
            // Wire layout: the tree name as an application-tagged string, then each item or error
            // in order. There is no count and no enclosing tag, so Decode has to find the end of
            // the list on its own.
            writer.WriteStringAP(treeName);
            foreach (DataOrError<Item, BACoidError> i in items)
            {
                i.Encode(writer);
            }
        }

        /// <summary>
        /// Decodes the specified payload.
        /// </summary>
        /// <param name="payload">The payload.</param>
        /// <returns>TreeItemOrBACoidError.</returns>
        public static TreeItemOrBACoidError Decode(byte[] payload)
        {
            return Decode(new BACnetReader(payload));
        }

        /// <summary>
        /// Decodes the specified reader.
        /// </summary>
        /// <param name="reader">The reader.</param>
        /// <returns>TreeItemOrBACoidError.</returns>
        public static TreeItemOrBACoidError Decode(BACnetReader reader)
        {
            string treeName = reader.ReadStringAP();
            List<DataOrError<Item, BACoidError>> itemOrErrors = new List<DataOrError<Item, BACoidError>>();

            // The list ends at the end of the stream or at the next application-tagged value, so
            // other application-tagged data can follow in the same stream. An item or error whose
            // encoding began with an application tag would end the list early.
            while (!reader.EndOfStream)
            {
                if (reader.PeekForAP())
                {
                    break;
                }

                DataOrError<Item, BACoidError> itemOrError = DataOrError<Item, BACoidError>.Decode(reader);
                itemOrErrors.Add(itemOrError);
            }

            // An empty list is valid: a payload holding only the tree name decodes to a tree with
            // no items.
            return new TreeItemOrBACoidError(treeName, itemOrErrors);
        }

        /// <summary>
        /// Gets the encoder.
        /// </summary>
        /// <returns>IBACnetEncoder{TreeItemOrBACoidError}.</returns>
        public IBACnetEncoder<TreeItemOrBACoidError> GetEncoder()
        {
            // The encoder holds no state, so a new one per call behaves the same as a shared one.
            return new Encoder();
        }

        private class Encoder : BACnetEncoder<TreeItemOrBACoidError>
        {
            /// <summary>
            /// Encodes the specified data.
            /// </summary>
            /// <param name="data">The data.</param>
            /// <param name="writer">The writer.</param>
            public override void Encode(TreeItemOrBACoidError data, BACnetWriter writer)
            {
                data.Encode(writer);
            }

            /// <summary>
            /// Decodes the specified reader.
            /// </summary>
            /// <param name="reader">The reader.</param>
            /// <returns>TreeItemOrBACoidError.</returns>
            public override TreeItemOrBACoidError Decode(BACnetReader reader)
            {
                return TreeItemOrBACoidError.Decode(reader);
            }
        }
    }
}
