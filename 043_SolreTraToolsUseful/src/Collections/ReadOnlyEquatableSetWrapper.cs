using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using SolreTra.Tools.Useful.Extensions.Exceptions;

namespace SolreTra.Tools.Useful.Collections
{
    /// <summary>
    /// Wraps an equatable set to make it read-only and equatable.
    /// </summary>
    /// <typeparam name="T">The type of elements in the set.</typeparam>
    [DebuggerTypeProxy(typeof(ReadOnlyEquatableSetDebugView<>))]
    [DebuggerDisplay("Count = {Count}")]
    public class ReadOnlyEquatableSetWrapper<T> : IReadOnlyEquatableSet<T>
    {
        /// <summary>
        /// Gets the number of elements contained in the set.
        /// </summary>
        public int Count => Source.Count;
        /// <summary>
        /// Gets the comparer used for comparing the elements in the set.
        /// </summary>
        public IEqualityComparer<T> Comparer => Source.Comparer;

        /// <summary>
        /// Gets the underlying source equatable set which contains all of the data.
        /// </summary>
        /// <returns>The underlying source equatable set which contains all the data.</returns>
        private IEquatableSet<T> Source { get; }

        /// <summary>
        /// Initializes a new instance of <see cref="ReadOnlyEquatableSetWrapper{T}"/>.
        /// </summary>
        /// <param name="source">The equatable set to wrap as read-only.</param>
        /// <exception cref="System.ArgumentNullException">When the <paramref name="source"/> is null.</exception>
        public ReadOnlyEquatableSetWrapper(IEquatableSet<T> source)
        {
            // The set is held by reference and not copied, so later changes to the source set show
            // through this view.
            Source = source.ThrowOnNullArgument(nameof(source));
        }

        /// <summary>
        /// Determines whether the collection contains the specified item.
        /// </summary>
        /// <param name="item">The item to check.</param>
        /// <returns>True if the item exists in the collection, otherwise false.</returns>
        public bool Contains(T item)
        {
            return Source.Contains(item);
        }

        /// <summary>
        /// Determines whether the set shares at least one common element with another collection.
        /// </summary>
        /// <param name="items">The collection to compare with the set.</param>
        /// <returns>True if the set and the collection share at least one common element; otherwise, false.</returns>
        /// <exception cref="System.ArgumentNullException">
        /// items is
        /// null.
        /// </exception>
        public bool Overlaps(IEnumerable<T> items)
        {
            // The set operations all pass straight through and use the source set's comparer.
            return Source.Overlaps(items);
        }

        /// <summary>
        /// Determines whether a set is a subset of a specified collection.
        /// </summary>
        /// <param name="items">The collection to compare with the set.</param>
        /// <returns>True if the set is a subset of items; otherwise, false.</returns>
        /// <exception cref="System.ArgumentNullException">items is null.</exception>
        public bool IsSubsetOf(IEnumerable<T> items)
        {
            return Source.IsSubsetOf(items);
        }

        /// <summary>
        /// Determines whether the set is a proper subset of a specified collection.
        /// </summary>
        /// <param name="items">The collection to search for in the set.</param>
        /// <returns>True if the set is a proper subset of items; otherwise, false.</returns>
        /// <exception cref="System.ArgumentNullException">items is null.</exception>
        public bool IsProperSubsetOf(IEnumerable<T> items)
        {
            return Source.IsProperSubsetOf(items);
        }

        /// <summary>
        /// Determines whether the set contains a second collection.
        /// </summary>
        /// <param name="items">The collection to look for in the set.</param>
        /// <returns> True if the set is a superset of items; otherwise, false.</returns>
        /// <exception cref="System.ArgumentNullException">items is null.</exception>
        public bool IsSupersetOf(IEnumerable<T> items)
        {
            return Source.IsSupersetOf(items);
        }

        /// <summary>
        /// Determines whether the set contains all elements of a specified collection.
        /// </summary>
        /// <param name="items">The collection to compare with the set.</param>
        /// <returns>True if the set is a proper superset of items; otherwise, false.</returns>
        /// <exception cref="System.ArgumentNullException">items is null.</exception>
        public bool IsProperSupersetOf(IEnumerable<T> items)
        {
            return Source.IsProperSupersetOf(items);
        }

        /// <summary>
        /// Gets an enumerator that iterates through the elements of the set.
        /// </summary>
        /// <returns>An enumerator that can be used to iterate through the set.</returns>
        public IEnumerator<T> GetEnumerator()
        {
            return Source.GetEnumerator();
        }

        /// <summary>
        /// Gets an enumerator that iterates through the elements of the set.
        /// </summary>
        /// <returns>An enumerator that can be used to iterate through the set.</returns>
        IEnumerator IEnumerable.GetEnumerator()
        {
            return Source.GetEnumerator();
        }

        /// <summary>
        /// Determines whether the current collection is equal in value to another equatable set.
        /// </summary>
        /// <param name="other">The other equatable set to compare against.</param>
        /// <returns>True if the collections are considered equal; otherwise false.</returns>
        public bool ValueEquals(IEquatableSet<T> other)
        {
            return Source.ValueEquals(other);
        }

        /// <summary>
        /// Determines whether the current collection is equal in value to another collection.
        /// </summary>
        /// <param name="other">The other collection to compare against.</param>
        /// <returns>True if the collections are considered equal; otherwise false.</returns>
        public bool ValueEquals(IEnumerable<T> other)
        {
            // Comparing against a plain enumerable is left to the source. The order of elements in
            // a set gives no guarantee of a match.
            return Source.ValueEquals(other);
        }

        /// <summary>
        /// Gets a hash code of the values of the collection.
        /// </summary>
        /// <returns>The hash code of the values in the collection.</returns>
        public int GetValueHashCode()
        {
            return Source.GetValueHashCode();
        }

        /// <summary>
        /// Makes an independent copy of the collection.
        /// </summary>
        /// <returns>A copy of the collection.</returns>
        public IEquatableSet<T> Copy()
        {
            // The copy is built from this view using the same comparer. The result is a new set,
            // so changing it never touches the source.
            return new EquatableSet<T>(this, Comparer);
        }

        public bool ValueEquals(IReadOnlyEquatableSet<T> other)
        {
            return Source.ValueEquals(other);
        }
    }

    /// <summary>
    /// A debugger view class for the <see cref="ReadOnlyEquatableSetWrapper{T}"/> class.
    /// </summary>
    /// <typeparam name="T">The type of elements in the set.</typeparam>
    internal sealed class ReadOnlyEquatableSetDebugView<T>
    {
        /// <summary>
        /// The set being viewed.
        /// </summary>
        private readonly IReadOnlyEquatableSet<T> set;

        /// <summary>
        /// Initializes a new instance of the <see cref="ReadOnlyEquatableSetDebugView{T}"/> class.
        /// </summary>
        /// <param name="list">The set to view.</param>
        /// <exception cref="System.ArgumentNullException">Thrown if <paramref name="list"/> is null.</exception>
        public ReadOnlyEquatableSetDebugView(IReadOnlyEquatableSet<T> list)
        {
            // The parameter is named list but holds a set. The name passed to the null check
            // follows that parameter name.
            set = list.ThrowOnNullArgument(nameof(list));
        }

        /// <summary>
        /// Gets the items in the set as an array.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.RootHidden)]
        public T[] Items => set.ToArray();
    }
}
