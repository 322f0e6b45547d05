using System;

namespace SolreTra.Tools.Garvevex.Objects
{
    /// <summary>
    /// An enumerated value.
    /// </summary>
    public struct Enum
    {
        /// <summary>
        /// Creates an enumerated value.
        /// </summary>
        /// <param name="member">The enumerated value.</param>
        public Enum(ushort member)
        {
            // Any ushort is accepted, and nothing checks it against a known list. Inside this
            // namespace the name hides System.Enum, which must be written in full here.
            this.Member = member;
        }

        /// <summary>
        /// The enumerated value.
        /// </summary>
        public ushort Member { get; private set; }

        /// <summary>
        /// Determines if two enumerated values are the same.
        /// </summary>
        /// <param name="a">An enumerated value.</param>
        /// <param name="b">Another enumerated value.</param>
        /// <returns>True, if the enumerated values are the same.  False, if otherwise.</returns>
        public static bool operator ==(Enum a, Enum b)
        {
            // Equality depends only on Member.
            return a.Member == b.Member;
        }

        /// <summary>
        /// Determines if two enumerated values are different.
        /// </summary>
        /// <param name="a">An enumerated value.</param>
        /// <param name="b">Another enumerated value.</param>
        /// <returns>True, if the enumerated values are different.  False, if otherwise.</returns>
        public static bool operator !=(Enum a, Enum b)
        {
            return !(a == b);
        }

        /// <summary>
        /// Determines if two enumerated values are equal.
        /// </summary>
        /// <param name="obj">An object.</param>
        /// <returns>True, if the object is an enumerated value equal to this one.  False, if otherwise.</returns>
        public override bool Equals(object obj)
        {
            if (obj is Enum)
            {
                Enum test = (Enum)obj;
                return this == test;
            }
            else
                return false;
        }

        /// <summary>
        /// Gets the hashcode for this enumerated value.
        /// </summary>
        /// <returns>The hashcode for this enumerated value.</returns>
        public override int GetHashCode()
        {
            unchecked
            {
                int hash = 13;
                // A ushort hashes as its own value, so the result is 403 + Member. Member 7 gives
                // 410.
                hash = (31 * hash) + this.Member.GetHashCode();
                return hash;
            }
        }

        /// <summary>
        /// Gets a string representation of this enumerated value.
        /// </summary>
        /// <returns>A string representation of this enumerated value.</returns>
        public override string ToString()
        {
            // Member 7 prints as "{ 7 }".
            return "{ " + this.Member.ToString() + " }";
        }
    }
}
