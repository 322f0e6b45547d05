/*
 * Declares a read-only set with value equality and ISet-style membership and subset tests. Copy
 * yields the mutable IEquatableSet, and ValueEquals also accepts any IEnumerable<T>.
 */
using System.Collections.Generic;
using SolreTra.Tools.Useful.Common;

namespace SolreTra.Tools.Useful.Collections
{
    public interface IReadOnlyEquatableSet<T> : 
        IEnumerable<T>, IValueEquatable<IReadOnlyEquatableSet<T>>, IValueEquatable<IEquatableSet<T>>, IValueEquatable<IEnumerable<T>>, IShallowCopyable<IEquatableSet<T>>
    {
        int Count { get; }
        IEqualityComparer<T> Comparer { get; }

        bool Contains(T item);
        bool Overlaps(IEnumerable<T> items);
        bool IsSubsetOf(IEnumerable<T> items);
        bool IsProperSubsetOf(IEnumerable<T> items);
        bool IsSupersetOf(IEnumerable<T> items);
        bool IsProperSupersetOf(IEnumerable<T> items);
    }
}
