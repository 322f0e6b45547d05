using System;
using System.Collections.Generic;

namespace SolreTra.Tools.Packaging
{
    /// <summary>
    /// Compares two instances of <see cref="UniqueIdentifier"/> objects for uniqueness.
    /// </summary>
    public class UniqueIdentifierEqualityComparer : IEqualityComparer<UniqueIdentifier>
    {
        /// <summary>
        /// Determines whether the specified <see cref="UniqueIdentifier"/> objects are equal.
        /// </summary>
        /// <param name="x">The first <see cref="UniqueIdentifier"/> object to compare.</param>
        /// <param name="y">The second <see cref="UniqueIdentifier"/> object to compare.</param>
        /// <returns><c>true</c>, if the specified objects are equal; otherwise <c>false</c>.</returns>
        public bool Equals(UniqueIdentifier x, UniqueIdentifier y)
        {
            // inspired by: https://stackoverflow.com/a/8990579
            if (x is null)
            {
                // Two nulls count as equal and a null never equals a non-null value.
                return y is null;
            }

            if (y is null)
            {
                return false;
            }

            // Equality and hashing both go through UniqueEntries, so the two must stay consistent
            // with each other.
            return x.UniqueEntries.Equals(y.UniqueEntries);
        }

        /// <summary>
        /// Gets the hash code for the specified <see cref="UniqueIdentifier"/>.
        /// </summary>
        /// <param name="obj">The <see cref="UniqueIdentifier"/>.</param>
        /// <returns>A hash code for the specified <see cref="UniqueIdentifier"/>.</returns>
        public int GetHashCode(UniqueIdentifier obj)
        {
            // A null obj throws here; null identifiers cannot be used as keys with this comparer.
            return obj.UniqueEntries.GetHashCode();
        }
    }
}
