using System;

using SolreTra.Garvevex.BACnet;

namespace SolreTra.Garvevex.Navigation
{
    /// <summary>
    /// Represents an immutable item identifier.
    /// </summary>
    public class ItemIdentifier : IEquatable<ItemIdentifier>, IBACnetEncodable<ItemIdentifier>
    {
        #region Private Data

        private readonly bool isFullyQualified;
        private readonly string reference;

        #endregion
        #region Constructors

        /// <summary>
        /// Constructs an item identifer around the specified reference.
        /// </summary>
        /// <param name="reference"></param>
        public ItemIdentifier(string reference)
        {
            if (reference == null)
                throw new ArgumentNullException("reference");

            this.reference = reference;
            FullyQualifiedReference tempReferenceItem;
            this.isFullyQualified = FullyQualifiedReference.TryParse(reference, out tempReferenceItem);
        }

        /// <summary>
        /// Used only for serialization; it leaves reference null. GetHashCode and Encode then
        /// depend on that null reference.
        /// </summary>
        private ItemIdentifier()
        {
        }

        #endregion
        #region Properties

        public string Reference { get { return this.reference; } set { throw new NotSupportedException("Setter is only to support XML serialization,Setting the Reference property is not supported"); } }
        public bool IsFullyQualified { get { return this.isFullyQualified; } set { throw new NotSupportedException("Setter is only to support XML serialization,Setting the IsFullyQualified property is not supported"); } }

        #endregion
        #region Methods

        /// <summary>
        /// Compares this instance of ItemIdentifier for equality against the specified obj.
        /// </summary>
        /// <param name="obj">An ItemIdentifier instance to compare against.</param>
        /// <returns>true if the reference strings are equal and of the same path type; otherwise false.</returns>
        public bool Equals(ItemIdentifier obj)
        {
            if (obj == null) return false;
            if (ReferenceEquals(this, obj)) return true;

            return Equals(obj.Reference, this.Reference) &&
                   obj.IsFullyQualified.Equals(this.IsFullyQualified);
        }

        /// <summary>
        /// Compares this instance of ItemIdentifier for equality against the specified obj.
        /// </summary>
        /// <param name="obj">An ItemIdentifier instance to compare against.</param>
        /// <returns>true if the ItemIdentifier has the same values as this one; otherwise false.</returns>
        public override bool Equals(Object obj)
        {
            if (obj == null) return false;
            if (ReferenceEquals(this, obj)) return true;
            if (obj.GetType() != typeof(ItemIdentifier)) return false;
            return Equals((ItemIdentifier)obj);
        }

        /// <summary>
        /// Serves as a hash function for a particular type.
        /// </summary>
        /// <returns>A hash code for the current ItemIdentifier.</returns>
        public override int GetHashCode()
        {
            // Multiplying by 397 spreads the flag's bits before the XOR, so a fully qualified
            // reference and an unqualified one with the same text hash differently.
            return (this.isFullyQualified.GetHashCode() * 397) ^ (this.reference.GetHashCode());
        }

        /// <summary>
        /// Returns the string representation of the reference path.
        /// </summary>
        /// <returns>The string representation of the reference path.</returns>
        public override string ToString()
        {
            return this.Reference;
        }

        /// <summary>
        /// Returns the string representation of the reference path of the given ItemIdentifier.
        /// </summary>
        /// <param name="id">The ItemIdentifier to use to lookup the reference path.</param>
        /// <returns>The string representation of the reference path.</returns>
        public static implicit operator string(ItemIdentifier id)
        {
            return id.Reference;
        }

        /// <summary>
        /// Creates a new ItemIdentifier with the fully qualified path specified as a functional named path.
        /// </summary>
        /// <returns>The new ItemIdentifier with the fully qualified path specified as a functional named path.</returns>
        public ItemIdentifier ToFunctionalNameIdentifier()
        {
            if (!this.isFullyQualified)
                return this;

            return new ItemIdentifier(FullyQualifiedReference.GetFunctionalName(this.reference));
        }

        #endregion

        #region IBACnetEncodable<ItemIdentifier> Members

        public IBACnetEncoder<ItemIdentifier> GetEncoder()
        {
            return new Encoder();
        }

        private class Encoder : BACnetEncoder<ItemIdentifier>
        {
            #region IBACnetEncoder<ItemIdentifier> Members

            public override void Encode(ItemIdentifier data, BACnetWriter writer)
            {
                data.Encode(writer);
            }

            public override ItemIdentifier Decode(BACnetReader reader)
            {
                return ItemIdentifier.Decode(reader);
            }

            #endregion
        }

        #endregion

        public byte[] Encode()
        {
            var writer = new BACnetWriter();
            Encode(writer);
            return writer.ToArray();
        }

        /// <summary>
        /// The wire form is only the reference string. The qualification flag is recomputed on
        /// decode rather than stored.
        /// </summary>
        public void Encode(BACnetWriter writer)
        {
            writer.WriteStringAP(this.Reference);
        }

        public static ItemIdentifier Decode(byte[] payload)
        {
            return Decode(new BACnetReader(payload));
        }

        public static ItemIdentifier Decode(BACnetReader reader)
        {
            return new ItemIdentifier(reader.ReadStringAP());
        }
    }
}
