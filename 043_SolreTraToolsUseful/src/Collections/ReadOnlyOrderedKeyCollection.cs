using SolreTra.Tools.Useful.Common;
using SolreTra.Tools.Useful.Extensions;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
namespace SolreTra.Tools.Useful.Collections
{
    /// <summary>
    /// Represents an ordered collection of keys.
    /// </summary>
    /// <typeparam name="TKey">The key type.</typeparam>
    [DebuggerDisplay("Count = {Count}")]
    [DebuggerTypeProxy(typeof(ReadOnlyOrderedKeyCollectionDebugView<>))]
    public abstract class ReadOnlyOrderedKeyCollection<TKey> : IIndexableEnumerable<TKey>,  IValueEquatable<ReadOnlyOrderedKeyCollection<TKey>>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ReadOnlyOrderedKeyCollection{TKey}"/> class.
        /// </summary>
        protected ReadOnlyOrderedKeyCollection()
        {

        }

        /// <summary>
        /// Gets the key comparer being used to compare and hash keys in the collection.
        /// </summary>
        public abstract IEqualityComparer<TKey> KeyComparer { get; }

        /// <summary>
        /// Gets the number of keys contained by the collection.
        /// </summary>
        public abstract int Count { get; }

        /// <summary>
        /// Gets the key at the specified index of the collection.
        /// </summary>
        /// <param name="index">The index of the key to get.</param>
        public abstract TKey this[int index] { get; }

        /// <summary>
        /// Gives the non-generic indexer the same result as the typed one.
        /// </summary>
        object IIndexableEnumerable.this[int index] => this[index];

        /// <summary>
        /// Gets a enumerator for the collection.
        /// </summary>
        /// <returns>An <see cref="IEnumerator{T}"/> enumerator.</returns>
        public abstract IEnumerator<TKey> GetEnumerator();


        /// <summary>
        /// Gets the integer index of a given key.
        /// </summary>
        /// <param name="key">The key to find the index.</param>
        public abstract int IndexOf(TKey key);

        /// <summary>
        /// Indicates whether a given key is contained in the collection of keys.
        /// </summary>
        /// <param name="key">The key to test.</param>
        /// <returns><see langword="true"/> if the key is contained by the collection; otherwise <see langword="false"/>.</returns>
        public abstract bool Contains(TKey key);

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        /// <summary>
        /// Indicates whether the current <see cref="ReadOnlyOrderedKeyCollection{TKey}"/> has equal key values to the parameter <see cref="ReadOnlyOrderedKeyCollection{TKey}"/>.
        /// </summary>
        /// <param name="other">The <see cref="ReadOnlyOrderedKeyCollection{TKey}"/> to compare.</param>
        public bool ValueEquals(ReadOnlyOrderedKeyCollection<TKey> other)
        {
            // Ordered comparison with this collection's comparer; the same keys in another order
            // compare unequal.
            return this.SequenceEqual(other, KeyComparer);
        }

        /// <summary>
        /// Gets a hash value for the <see cref="ReadOnlyOrderedKeyCollection{TKey}"/> a based on the value of its keys.
        /// </summary>
        public int GetValueHashCode()
        {
            // Passing false asks for the order-dependent hash, to match the ordered SequenceEqual.
            return this.GetValueHashCode(false);
        }
    }
}
