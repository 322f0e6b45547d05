using SolreTra.Tools.Garvevex.Constants;

namespace SolreTra.Tools.Garvevex.Objects
{
    /// <summary>
    /// Uniquely identifies an object on a BACnet device.
    /// </summary>
    public class BACoidReference : Reference
    {
        /// <summary>
        /// Creates a BACoidReference.
        /// </summary>
        /// <param name="reference">The BACoid of the object.</param>
        public BACoidReference(BACoid reference)
        {
            // BACoid is a struct, so the reference keeps its own copy of the identifier.
            this.Value = reference;
        }

        /// <summary>
        /// The value of the reference.
        /// </summary>
        public BACoid Value { get; private set; }

        /// <summary>
        /// The format of the object reference.
        /// </summary>
        public override ReferenceFormat Format
        {
            get { return ReferenceFormat.BACoid; }
        }

        /// <summary>
        /// Determines whether the given object is equal to this BACoidReference.
        /// </summary>
        /// <param name="obj">An object.</param>
        /// <returns>True, if the object is a BACoidReference equal to this one.  False, if otherwise.</returns>
        public override bool Equals(object obj)
        {
            if (obj is null)
                return false;

            // Only BACoidReference instances can match. A fully-qualified or external reference
            // naming the same object is never equal.
            var b = obj as BACoidReference;
            if (b is null)
                return false;

            return (this == b) || this.Value == b.Value;
        }

        /// <summary>
        /// Gets the hashcode for this object.
        /// </summary>
        /// <returns>The hashcode for this object.</returns>
        public override int GetHashCode()
        {
            unchecked
            {
                // Format is mixed in so the hash follows the same kind-specific equality as
                // Equals.
                return ((17 * 486187739) + this.Format.GetHashCode()) * 486187739 + this.Value.GetHashCode();
            }
        }

        /// <summary>
        /// A string representation of this reference.
        /// </summary>
        /// <returns>A string representation of this reference.</returns>
        public override string ToString()
        {
            return this.Value.ToString();
        }

        /// <summary>
        /// Determines whether two BACoidReferences are equal.
        /// </summary>
        /// <param name="a">A reference.</param>
        /// <param name="b">Another reference.</param>
        /// <returns>True, if the references are equal.  False, if otherwise.</returns>
        public static bool operator ==(BACoidReference a, BACoidReference b)
        {
            // The null checks use ReferenceEquals and "is null" rather than ==, which would call
            // this operator again.
            if (object.ReferenceEquals(a, b)) return true;
            if (a is null || b is null) return false;

            return a.Value == b.Value;
        }

        /// <summary>
        /// Determines whether two BACoidReferences are different.
        /// </summary>
        /// <param name="a">A reference.</param>
        /// <param name="b">Another reference.</param>
        /// <returns>True, if the references are different.  False, if otherwise.</returns>
        public static bool operator !=(BACoidReference a, BACoidReference b)
        {
            return !(a == b);
        }
    }
}
