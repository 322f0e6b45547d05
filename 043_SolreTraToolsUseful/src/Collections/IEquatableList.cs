/*
 * Declares a list contract that joins the generic, read-only and non-generic list interfaces with
 * value equality and hashing, shallow copying, reordering and a read-only view. It adds range,
 * search and sort members whose parameter shapes follow those of List<T>.
 */
using System.Collections;
using System.Collections.Generic;

using SolreTra.Tools.Useful.Common;

namespace SolreTra.Tools.Useful.Collections {
    public interface IEquatableList<T> : IList<T>, IReadOnlyList<T>, IList, IValueEquatable<IEquatableList<T>>,
        IValueEquatable<IReadOnlyEquatableList<T>>, IValueEquatable<IEnumerable<T>>, IValueHashable,
        IShallowCopyable<IEquatableList<T>>, IReorderable<T>, IAsReadOnly<IReadOnlyEquatableList<T>> {
        /// <summary>
        /// Redeclared with new because several inherited collection interfaces each declare Count,
        /// which would make Count ambiguous when called through this interface.
        /// </summary>
        new int Count { get; }
        /// <summary>
        /// Likewise replaces the IList&lt;T&gt;, IReadOnlyList&lt;T&gt; and object-typed IList
        /// indexers with a single indexer.
        /// </summary>
        new T this[int index] { get; set; }
        IEqualityComparer<T> Comparer { get; }

        void AddRange(IEnumerable<T> values);
        int BinarySearch(int index, int count, T value, IComparer<T> comparer);
        int BinarySearch(T value);
        int BinarySearch(T value, IComparer<T> comparer);
        T Find(System.Func<T, bool> match);
        /// <summary>
        /// Subsets come back as IEquatableList&lt;T&gt;, so they keep the same contract as the
        /// source list.
        /// </summary>
        IEquatableList<T> FindAll(System.Func<T, bool> match);
        int FindLastIndex(System.Func<T, bool> match);
        int FindLastIndex(int startIndex, System.Func<T, bool> match);
        int FindLastIndex(int startIndex, int count, System.Func<T, bool> match);
        IEquatableList<T> GetRange(int startIndex, int count);
        int IndexOf(T item);
        int IndexOf(T item, int startIndex);
        int IndexOf(T item, int startIndex, int count);
        void InsertRange(int index, IEnumerable<T> values);
        int LastIndexOf(T value);
        int LastIndexOf(T value, int startIndex);
        int LastIndexOf(T value, int startIndex, int count);
        void RemoveRange(int index, int count);
        void Reverse(int startIndex, int count);
        void Sort();
        void Sort(System.Comparison<T> comparison);
        void Sort(IComparer<T> comparer);
        void Sort(int index, int count, IComparer<T> comparer);
    }
}
