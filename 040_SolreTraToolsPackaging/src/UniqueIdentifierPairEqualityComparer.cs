/*
 * Equality comparer for UniqueIdentifierPair that accepts the same reference as equal and
 * otherwise defers to the pair's own Equals and GetHashCode.
 */
using System;
using System.Collections.Generic;

namespace SolreTra.Tools.Packaging
{
    internal class UniqueIdentifierPairEqualityComparer : IEqualityComparer<UniqueIdentifierPair>
    {
        public bool Equals(UniqueIdentifierPair x, UniqueIdentifierPair y)
        {
            // sanity check
            if (object.ReferenceEquals(x, y))
            {
                // Two nulls also end here, before x.Equals is reached.
                return true;
            }

            return x.Equals(y);
        }

        public int GetHashCode(UniqueIdentifierPair obj)
        {
            return obj.GetHashCode();
        }
    }
}
