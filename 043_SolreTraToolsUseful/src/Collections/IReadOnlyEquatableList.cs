/*
 * Declares a read-only list whose equality is by value, so it can be compared with mutable or
 * read-only equatable lists and with any IEnumerable<T>. Its search methods follow List<T>'s
 * signatures but take Func<T, bool> instead of Predicate<T>.
 */
using System;
using System.Collections.Generic;
using SolreTra.Tools.Useful.Common;

namespace SolreTra.Tools.Useful.Collections
{
    /// <summary>Represents a read-only collection of elements that can be accessed by index.</summary>
    public interface IReadOnlyEquatableList<T> :
        IReadOnlyList<T>,
        IValueEquatable<IEquatableList<T>>,
        IValueEquatable<IReadOnlyEquatableList<T>>,
        IValueEquatable<IEnumerable<T>>,
        IShallowCopyable<EquatableList<T>>
    {
        #region Properties

        IEqualityComparer<T> Comparer { get; }
        /// <summary>
        /// Redeclared with new to hide IReadOnlyCollection&lt;T&gt;'s Count, so one public Count in
        /// an implementation satisfies both.
        /// </summary>
        new int Count { get; }

        #endregion

        #region Methods

        bool Contains(T item);
        void CopyTo(T[] array, int arrayIndex);
        int IndexOf(T item);
        int BinarySearch(T value);
        int BinarySearch(T value, IComparer<T> comparer);
        int BinarySearch(int index, int count, T value, IComparer<T> comparer);
        /// <summary>
        /// FindAll and GetRange return the mutable IEquatableList, and Copy returns the concrete
        /// EquatableList, rather than a read-only list.
        /// </summary>
        IEquatableList<T> FindAll(Func<T, bool> match);
        int FindLastIndex(Func<T, bool> match);
        int FindLastIndex(int startIndex, Func<T, bool> match);
        int FindLastIndex(int startIndex, int count, Func<T, bool> match);
        int IndexOf(T item, int startIndex);
        int IndexOf(T item, int startIndex, int count);

        int LastIndexOf(T value, int startIndex, int count);
        int LastIndexOf(T value);
        int LastIndexOf(T value, int startIndex);
        IEquatableList<T> GetRange(int startIndex, int count);

        #endregion
    }
}
