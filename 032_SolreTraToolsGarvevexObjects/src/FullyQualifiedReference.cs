using SolreTra.Tools.Garvevex.Constants;

namespace SolreTra.Tools.Garvevex.Objects
{
    /// <summary>
    /// An identifier that uniquely identifies an object.  Not applicable to objects unsupported by the Garvevex UI.
    /// </summary>
    public class FullyQualifiedReference : Reference
    {
        /// <summary>
        /// Create a fully-qualified reference.
        /// </summary>
        /// <param name="reference">The fully qualified reference.</param>
        public FullyQualifiedReference(string reference)
        {
            // No null replacement happens here, so Value can be null when constructed directly.
            // AttributeReference passes "" instead.
            this.Value = reference;
        }

        /// <summary>
        /// The value of the reference.
        /// </summary>
        public string Value { get; private set; }

        /// <summary>
        /// The format of this reference.
        /// </summary>
        public override ReferenceFormat Format
        {
            get { return ReferenceFormat.FullyQualified; }
        }

        /// <summary>
        /// Determines if the given object is a FullyQualifiedReference equal to this FullyQualifiedReference.
        /// </summary>
        /// <param name="obj">An object.</param>
        /// <returns>True, if the object is a FullyQualifiedReference equal to this FullyQualifiedReference.</returns>
        public override bool Equals(object obj)
        {
            if (obj is null)
                return false;

            var b = obj as FullyQualifiedReference;
            if (b is null)
                return false;

            // String == is ordinal, so the comparison is case-sensitive and "A.B" and "a.b" are
            // different references.
            return (this == b) || this.Value == b.Value;
        }

        /// <summary>
        /// Gets the hashcode for this reference.
        /// </summary>
        /// <returns>The hashcode for this reference.</returns>
        public override int GetHashCode()
        {
            unchecked
            {
                // Format is part of the hash so it follows the same kind-specific equality as
                // Equals.
                return ((17 * 486187739) + this.Format.GetHashCode()) * 486187739 + (this.Value?.GetHashCode() ?? 0);
            }
        }

        /// <summary>
        /// A string representation of this reference.
        /// </summary>
        /// <returns>A string representation of this reference.</returns>
        public override string ToString()
        {
            // A null Value prints as the empty string.
            return this.Value ?? "";
        }

        /// <summary>
        /// Determines if two FullyQualifiedReferences are equal.
        /// </summary>
        /// <param name="a">A reference.</param>
        /// <param name="b">Another reference.</param>
        /// <returns>True, if the references are equal.  False, if otherwise.</returns>
        public static bool operator ==(FullyQualifiedReference a, FullyQualifiedReference b)
        {
            // The null checks avoid == on this type, which would call this operator again.
            if (object.ReferenceEquals(a, b)) return true;
            if (a is null || b is null) return false;

            return a.Value == b.Value;
        }

        /// <summary>
        /// Determines if two FullyQualifiedReferences are different.
        /// </summary>
        /// <param name="a">A reference.</param>
        /// <param name="b">Another reference.</param>
        /// <returns>True, if the references are different.  False, if otherwise.</returns>
        public static bool operator !=(FullyQualifiedReference a, FullyQualifiedReference b)
        {
            return !(a == b);
        }
    }
}
