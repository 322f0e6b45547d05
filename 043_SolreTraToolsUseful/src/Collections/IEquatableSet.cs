/*
 * Declares a mutable set contract that extends ISet<T> with value equality and hashing, a
 * read-only view, shallow copying, an exposed equality comparer, and void set-algebra operations
 * that accept any IEnumerable<T>.
 */
using System.Collections.Generic;

using SolreTra.Tools.Useful.Common;

namespace SolreTra.Tools.Useful.Collections {
    public interface IEquatableSet<T> : ISet<T>, IValueEquatable<IEquatableSet<T>>, IValueHashable,
        IValueEquatable<IEnumerable<T>>, IValueEquatable<IReadOnlyEquatableSet<T>>,
        IAsReadOnly<IReadOnlyEquatableSet<T>>, IShallowCopyable<IEquatableSet<T>> {
        IEqualityComparer<T> Comparer { get; }

        void Difference(IEnumerable<T> items);
        void Intersect(IEnumerable<T> items);
        void Union(IEnumerable<T> items);
        void SymmetricDifference(IEnumerable<T> items);
        void AddRange(IEnumerable<T> items);
    }
}
