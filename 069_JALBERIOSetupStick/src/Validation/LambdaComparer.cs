/*
 * Equality comparer driven by a supplied function; ResponseModelBase uses it to treat results with
 * the same Key as duplicates.
 */
using System;
using System.Collections.Generic;

namespace JALBERIO.Setup.Stick.Validation
{
    public class LambdaComparer<T> : IEqualityComparer<T>
    {
        private readonly Func<T, T, bool> comparer;
        private readonly Func<T, int> hashCode;

        public LambdaComparer(Func<T, T, bool> comparer)
            : this(comparer, x => x.GetHashCode())
        { }

        public LambdaComparer(Func<T, T, bool> comparer, Func<T, int> hashCode)
        {
            if (comparer == null)
                throw new ArgumentNullException("comparer");
            if (hashCode == null)
                throw new ArgumentNullException("hashCode");

            this.comparer = comparer;
            this.hashCode = hashCode;
        }

        public bool Equals(T x, T y)
        {
            return comparer(x, y);
        }

        public int GetHashCode(T obj)
        {
            // Returning one value for every item puts all items in the same hash bucket, so a
            // HashSet decides membership only through the comparer function.
            return 0; //Force call 'Equals(T x, T y)'
        }
    }
}
