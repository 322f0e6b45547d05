using SolreTra.Tools.Useful.Common;
using SolreTra.Tools.Useful.Extensions;
using System.Collections.Generic;
using System.Diagnostics;
namespace SolreTra.Tools.Useful.Collections
{
    /// <summary>
    /// Represents a collection of keys.
    /// </summary>
    /// <typeparam name="TKey">The key type.</typeparam>
    [DebuggerDisplay("Count = {Count}")]
    [DebuggerTypeProxy(typeof(ReadOnlyKeyCollectionDebugView<>))]
    public abstract class ReadOnlyKeyCollection<TKey> : IEnumerable<TKey>,  IValueEquatable<ReadOnlyKeyCollection<TKey>>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ReadOnlyKeyCollection{TKey}"/> class.
        /// </summary>
        protected ReadOnlyKeyCollection()
        {

        }

        /// <summary>
        /// Gets the key comparer being used compare or generate hashes for the keys.
        /// </summary>
        public abstract IEqualityComparer<TKey> KeyComparer { get; }


        /// <summary>
        /// Indicates whether a given key is contained by the collection.
        /// </summary>
        /// <param name="key">The key to test.</param>
        /// <returns><see langword="true"/> if the key is contained by the collection; otherwise <see langword="false"/>.</returns>
        public abstract bool Contains(TKey key);

        /// <summary>
        /// Gets the number of keys in the collection.
        /// </summary>
        public abstract int Count { get; }

        /// <summary>
        /// Returns an enumerator that iterates through the collection of keys.
        /// </summary>
        public abstract IEnumerator<TKey> GetEnumerator();
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        /// <summary>
        /// Indicates whether the current <see cref="ReadOnlyKeyCollection{TKey}"/> has equal key values to the parameter <see cref="ReadOnlyKeyCollection{TKey}"/>.
        /// </summary>
        /// <param name="other"><see cref="ReadOnlyKeyCollection{TKey}"/> to compare.</param>
        public bool ValueEquals(ReadOnlyKeyCollection<TKey> other)
        {
            // Unordered comparison: the same keys in any order count as equal, and duplicates
            // count once.
            var hashset = new HashSet<TKey>(this, KeyComparer);
            // With a null other, SetEquals throws instead of returning false.
            return hashset.SetEquals(other);
        }

        /// <summary>
        /// Gets a hash value for the <see cref="ReadOnlyKeyCollection{TKey}"/> a based on the value of its keys.
        /// </summary>
        public int GetValueHashCode()
        {
            // Passing true asks for the hash of the unordered collection, to match the set-based
            // ValueEquals.
            return this.GetValueHashCode(true);
        }
    }
}
