using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Useful.Extensions.Exceptions;

namespace SolreTra.Tools.Useful.Collections
{
    /// <summary>
    /// Wraps an equatable list to make it read-only and equatable.
    /// </summary>
    /// <typeparam name="T">The type of elements in the collection.</typeparam>
    [DebuggerTypeProxy(typeof(ReadOnlyEquatableListDebugView<>))]
    [DebuggerDisplay("Count = {Count}")]
    public class ReadOnlyEquatableListWrapper<T> : IReadOnlyEquatableList<T>
    {
        /// <summary>
        /// Gets the data of the collection.
        /// </summary>
        /// <returns>The collection data.</returns>
        private IEquatableList<T> Data { get; }

        /// <summary>
        /// Gets the comparer used for comparing elements.
        /// </summary>
        /// <returns>The comparer.</returns>
        public IEqualityComparer<T> Comparer => Data.Comparer;

        /// <summary>
        /// Gets the number of elements in the collection.
        /// </summary>
        /// <returns>The number of elements.</returns>
        public int Count => Data.Count;

        /// <summary>
        /// Indexer for retrieving an item from the read-only list.
        /// </summary>
        /// <param name="index">The index of the item to retrieve.</param>
        /// <returns>The item at the specified index.</returns>
        public T this[int index] => Data[index];

        /// <summary>
        /// Initializes a new instance of <see cref="ReadOnlyEquatableListWrapper{T}"/>.
        /// </summary>
        /// <param name="source">The source collection.</param>
        /// <exception cref="ArgumentNullException">When <paramref name="source"/> is null.</exception>
        public ReadOnlyEquatableListWrapper(IEquatableList<T> source)
        {
            // The list is held by reference and not copied, so later changes to the source list
            // show through this view.
            Data = source.ThrowOnNullArgument(nameof(source));
        }

        /// <summary>
        /// Determines whether the collection contains a specific value.
        /// </summary>
        /// <param name="item">The item to search for.</param>
        /// <returns>True if the item is found, otherwise false.</returns>
        public bool Contains(T item)
        {
            return Data.Contains(item);
        }

        /// <summary>
        /// Copies the elements of the collection to a specified array, starting at a particular array index.
        /// </summary>
        /// <param name="array">The one-dimensional array that is the destination of the elements copied from the collection.</param>
        /// <param name="arrayIndex">The zero-based index in the array at which copying begins.</param>
        public void CopyTo(T[] array, int arrayIndex)
        {
            // This passes straight through, so array bounds and null checks are left to the source
            // list.
            Data.CopyTo(array, arrayIndex);
        }

        /// <summary>
        /// Returns an enumerator that iterates through the collection.
        /// </summary>
        /// <returns>An enumerator for the collection.</returns>
        public IEnumerator<T> GetEnumerator()
        {
            return Data.GetEnumerator();
        }

        /// <summary>
        /// Returns an enumerator that iterates through the collection.
        /// </summary>
        /// <returns>An enumerator for the collection.</returns>
        IEnumerator IEnumerable.GetEnumerator()
        {
            return Data.GetEnumerator();
        }

        /// <summary>
        /// Determines the index of a specific item in the collection.
        /// </summary>
        /// <param name="item">The item to locate in the collection.</param>
        /// <returns>
        /// The index of the item if found in the collection; otherwise, -1.
        /// </returns>
        public int IndexOf(T item)
        {
            return Data.IndexOf(item);
        }

        /// <summary>
        /// The list must already be sorted by the default order. A negative result is the
        /// complement of the insertion index; for example, -1 means the value belongs at index 0.
        /// </summary>
        public int BinarySearch(T value)
        {
            return Data.BinarySearch(value);
        }

        /// <exception cref="System.ArgumentOutOfRangeException">
        /// index
        /// is less than 0.-or-count is less than
        /// 0
        /// </exception>
        /// <exception cref="System.ArgumentException">
        /// index and count do not denote
        /// a valid range in the <see cref="T:System.Collections.Generic.List`1" />.
        /// </exception>
        /// <exception cref="System.InvalidOperationException">
        /// comparer is null, and the
        /// default comparer <see cref="P:System.Collections.Generic.Comparer`1.Default" /> cannot find
        /// implementation of the <see cref="T:System.IComparable`1" /> generic interface or
        /// the <see cref="T:System.IComparable" /> interface for type T.
        /// </exception>
        public int BinarySearch(T value, IComparer<T> comparer)
        {
            return Data.BinarySearch(value, comparer);
        }

        /// <param name="index">
        /// The zero-based starting index of the range to search.</param>
        /// <param name="count">
        /// The length of the range to search.</param>
        /// <param name="value">
        /// The object to locate. The value can be null for reference
        /// types.</param>
        /// <param name="comparer">
        /// The <see cref="T:System.Collections.Generic.IComparer`1" /> implementation to use when comparing elements.-or-null to
        /// use the default comparer <see cref="P:System.Collections.Generic.Comparer`1.Default" />.</param>
        /// <exception cref="System.ArgumentOutOfRangeException">
        /// index
        /// is less than 0.-or-count is less than
        /// 0
        /// </exception>
        /// <exception cref="System.ArgumentException">
        /// index and count do not denote
        /// a valid range in the <see cref="T:System.Collections.Generic.List`1" />.
        /// </exception>
        /// <exception cref="System.InvalidOperationException">
        /// comparer is null, and the
        /// default comparer <see cref="P:System.Collections.Generic.Comparer`1.Default" /> cannot find
        /// implementation of the <see cref="T:System.IComparable`1" /> generic interface or
        /// the <see cref="T:System.IComparable" /> interface for type T.
        /// </exception>
        public int BinarySearch(int index, int count, T value, IComparer<T> comparer)
        {
            return Data.BinarySearch(index, count, value, comparer);
        }

        /// <exception cref="System.ArgumentNullException">
        /// match is null.</exception>
        public IEquatableList<T> FindAll(Func<T, bool> match)
        {
            return Data.FindAll(match);
        }

        /// <summary>
        /// This returns -1 when no element matches.
        /// </summary>
        public int FindLastIndex(Func<T, bool> match)
        {
            return Data.FindLastIndex(match);
        }

        /// <param name="startIndex">
        /// The starting point in the collection of the backwards search.</param>
        /// <exception cref="System.ArgumentOutOfRangeException">
        /// startIndex is outside the range
        /// of valid indexes for the <see cref="T:System.Collections.Generic.List`1" />.
        /// </exception>
        /// <exception cref="System.ArgumentNullException">
        /// match is null.</exception>
        public int FindLastIndex(int startIndex, Func<T, bool> match)
        {
            return Data.FindLastIndex(startIndex, match);
        }

        /// <param name="startIndex">
        /// The starting point in the collection of the backwards search.</param>
        /// <param name="count">
        /// The number of elements in the section to search.</param>
        /// <exception cref="System.ArgumentOutOfRangeException">
        /// startIndex is outside the range
        /// of valid indexes for the <see cref="T:System.Collections.Generic.List`1" />.-or-count is less than
        /// 0.-or-startIndex and count do not specify a valid
        /// section in the <see cref="T:System.Collections.Generic.List`1" />.
        /// </exception>
        /// <exception cref="System.ArgumentNullException">
        /// match is null.</exception>
        public int FindLastIndex(int startIndex, int count, Func<T, bool> match)
        {
            return Data.FindLastIndex(startIndex, count, match);
        }

        public int IndexOf(T item, int startIndex)
        {
            return Data.IndexOf(item, startIndex);
        }

        public int IndexOf(T item, int startIndex, int count)
        {
            return Data.IndexOf(item, startIndex, count);
        }

        /// <param name="value">
        /// The object to locate in the <see cref="T:System.Collections.Generic.List`1" />. The
        /// value can be null for reference types.</param>
        /// <param name="startIndex">
        /// The starting index of the backward search.</param>
        /// <param name="count">
        /// The number of elements in the section to search.</param>
        /// <exception cref="System.ArgumentOutOfRangeException">
        /// startIndex is outside the range
        /// of valid indexes for the <see cref="T:System.Collections.Generic.List`1" />.-or-count is less than
        /// 0.-or-startIndex and count do not specify a valid
        /// section in the <see cref="T:System.Collections.Generic.List`1" />.
        /// </exception>
        public int LastIndexOf(T value, int startIndex, int count)
        {
            return Data.LastIndexOf(value, startIndex, count);
        }

        /// <param name="value">
        /// The object to locate in the <see cref="T:System.Collections.Generic.List`1" />. The
        /// value can be null for reference types.</param>
        public int LastIndexOf(T value)
        {
            return Data.LastIndexOf(value);
        }

        /// <param name="value">
        /// The object to locate in the <see cref="T:System.Collections.Generic.List`1" />. The
        /// value can be null for reference types.</param>
        /// <param name="startIndex">
        /// The starting index of the backward search.</param>
        /// <exception cref="System.ArgumentOutOfRangeException">
        /// startIndex is outside the range
        /// of valid indexes for the <see cref="T:System.Collections.Generic.List`1" />.
        /// </exception>
        public int LastIndexOf(T value, int startIndex)
        {
            return Data.LastIndexOf(value, startIndex);
        }

        /// <param name="startIndex">
        /// The zero-based <see cref="T:System.Collections.Generic.List`1" /> index at which the range
        /// starts.</param>
        /// <param name="count">
        /// The number of elements in the range.</param>
        /// <exception cref="System.ArgumentOutOfRangeException">
        /// startIndex is outside the range
        /// of valid indexes for the <see cref="T:System.Collections.Generic.List`1" />.-or-count is less than
        /// 0.
        /// </exception>
        /// <exception cref="System.ArgumentException">
        /// startIndex and count do not
        /// denote a valid range of elements in the <see cref="T:System.Collections.Generic.List`1" />.
        /// </exception>
        public IEquatableList<T> GetRange(int startIndex, int count)
        {
            return Data.GetRange(startIndex, count);
        }

        /// <summary>
        /// Determines whether the collection is value-equal to another collection.
        /// </summary>
        /// <param name="other">The collection to compare against.</param>
        /// <returns>True if both collections are value-equal; otherwise false.</returns>
        public bool ValueEquals(IEnumerable<T> other)
        {
            // A null argument returns false and never throws.
            if (other == null)                                     return false;
            // The other collection is made indexable so it can be compared position by position.
            // Order matters, so [1,2] does not equal [2,1].
            var otherIdxEntry = other.ToIndexable();
            // A length check up front rules out different sizes before any elements are compared.
            if (Count != otherIdxEntry.Count) return false;
            for (var i = 0; i < Count; i++)
            {
                // Only this list's comparer is used here, because a plain enumerable has no
                // comparer of its own.
                if (!Comparer.Equals(this[i], otherIdxEntry[i])) return false;
            }

            return true;
        }

        /// <inheritdoc />
        /// <summary>
        /// Determines whether the current collection is value equal to another equatable list.
        /// </summary>
        /// <param name="other">The equatable list to compare against.</param>
        /// <returns>True if the two collections are equal; otherwise, false.</returns>
        public bool ValueEquals(IEquatableList<T> other)
        {
            if (other == null)                                     return false;
            if (Count != other.Count)                              return false;
            // This list's comparer and the other list's comparer are combined here. How they
            // combine is decided by MultiEqualityComparer.
            var equalityComparer = new MultiEqualityComparer<T>(Comparer, other.Comparer);
            for (var i = 0; i < Count; i++)
            {
                if (!equalityComparer.Equals(this[i], other[i])) return false;
            }

            return true;
        }

        /// <summary>
        /// Value-equals comparison for two read-only equatable lists.
        /// </summary>
        /// <param name="other">The other read-only equatable list.</param>
        /// <returns>True if the two read-only equatable lists are value-equal; otherwise false.</returns>
        public bool ValueEquals(IReadOnlyEquatableList<T> other)
        {
            if (other == null)                                     return false;
            if (Count != other.Count)                              return false;
            // The same combined-comparer rule applies here as in the IEquatableList overload, so
            // the two overloads agree.
            var equalityComparer = new MultiEqualityComparer<T>(Comparer, other.Comparer);
            for (var i = 0; i < Count; i++)
            {
                if (!equalityComparer.Equals(this[i], other[i])) return false;
            }

            return true;
        }

        /// <summary>
        /// Gets a hash code of the values of the collection.
        /// </summary>
        /// <returns>The hash code of the values in the collection.</returns>
        public int GetValueHashCode()
        {
            // The hash comes from the source list, so lists that compare equal are expected to get
            // equal hashes from the same source logic.
            return Data.GetValueHashCode();
        }

        /// <inheritdoc />
        /// <summary>
        /// Makes an independent copy of the collection.
        /// </summary>
        /// <returns>A copy of the collection.</returns>
        public EquatableList<T> Copy()
        {
            // The copy is built from this view using the same comparer. The result is a new list,
            // so changing it never touches the source.
            return new EquatableList<T>(this, Comparer);
        }
    }

    /// <summary>
    /// A debugger view class for the <see cref="ReadOnlyEquatableListWrapper{T}"/> class.
    /// </summary>
    /// <typeparam name="T">The type of elements in the collection.</typeparam>
    internal sealed class ReadOnlyEquatableListDebugView<T>
    {
        /// <summary>
        /// The list being viewed.
        /// </summary>
        private readonly ReadOnlyEquatableListWrapper<T> list;

        /// <summary>
        /// Initializes a new instance of the <see cref="ReadOnlyEquatableListDebugView{T}"/> class.
        /// </summary>
        /// <param name="list">The list to view.</param>
        /// <exception cref="System.ArgumentNullException">Thrown if <paramref name="list"/> is null.</exception>
        public ReadOnlyEquatableListDebugView(ReadOnlyEquatableListWrapper<T> list)
        {
            // The debugger creates this view; a null list throws ArgumentNullException here
            // instead of failing later.
            this.list = list.ThrowOnNullArgument(nameof(list));
        }

        /// <summary>
        /// Gets the items in the list as an array.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.RootHidden)]
        public T[] Items => list.ToArray();
    }
}
