using SolreTra.Tools.Useful.Common;
using System;
using System.Collections.Generic;
namespace SolreTra.Tools.Useful.Collections
{
    /// <summary>
    /// Represents an ordered collection of keys.
    /// </summary>
    /// <typeparam name="TKey">The key type.</typeparam>
    public abstract class OrderedKeyCollection<TKey> : ReadOnlyOrderedKeyCollection<TKey>, IReorderable<TKey>, IAsReadOnly<ReadOnlyOrderedKeyCollection<TKey>>
    {

        /// <summary>
        /// Moves a given key to the first position in the collection of keys.
        /// </summary>
        /// <param name="key">The key to move.</param>
        public abstract void MoveToFirst(TKey key);

        /// <summary>
        /// Moves a key at a given index to the first position in the collection of keys.
        /// </summary>
        /// <param name="index">The index of the key to move.</param>
        public abstract void MoveIndexToFirst(int index);

        /// <summary>
        /// Moves a given key to the last position in the collection of keys.
        /// </summary>
        /// <param name="key">The key to move.</param>
        public abstract void MoveToLast(TKey key);

        /// <summary>
        /// Moves a key at a given index to the last position in the collection of keys.
        /// </summary>
        /// <param name="index">The index of the key to move.</param>
        public abstract void MoveIndexToLast(int index);

        /// <inheritdoc/>
        public abstract void Reorder(int index, int destinationIndex);

        /// <inheritdoc/>
        public abstract void Reverse();

        /// <inheritdoc/>
        public abstract void Swap(int i, int j);

        /// <summary>
        /// Initializes a new instance of the <see cref="OrderedKeyCollection{TKey}"/> class.
        /// </summary>
        protected OrderedKeyCollection()
        {

        }

        /// <summary>
        /// Gets a read only wrapper for this <see cref="OrderedKeyCollection{TKey}"/>
        /// </summary>
        public ReadOnlyOrderedKeyCollection<TKey> AsReadOnly()
        {
            // The wrapper holds this collection, not a copy, so later reorders show through it,
            // while the wrapper itself offers no mutators.
            return new ReadOnlyOrderedKeyCollectionWrapper(this);
        }

        /// <summary>
        /// Forwards each read to the source, so it stays current and never changes the order.
        /// </summary>
        private class ReadOnlyOrderedKeyCollectionWrapper : ReadOnlyOrderedKeyCollection<TKey>
        {
            private OrderedKeyCollection<TKey> Source { get; }
            public ReadOnlyOrderedKeyCollectionWrapper(OrderedKeyCollection<TKey> source)
            {
                this.Source = source;
            }

            public override int Count => Source.Count;

            public override IEqualityComparer<TKey> KeyComparer => Source.KeyComparer;

            public override TKey this[int index] => Source[index];

            public override IEnumerator<TKey> GetEnumerator()
            {
                return Source.GetEnumerator();
            }

            public override int IndexOf(TKey key)
            {
                return Source.IndexOf(key);
            }

            public override bool Contains(TKey key)
            {
                return Source.Contains(key);
            }
        }
    }
}
