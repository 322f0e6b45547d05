using SolreTra.Tools.Useful.Common;
using System;
using System.Collections.Generic;
namespace SolreTra.Tools.Useful.Collections
{
    /// <summary>
    /// Represents a collection of removable keys.
    /// </summary>
    /// <typeparam name="TKey">The key type.</typeparam>
    public abstract class RemovableKeyCollection<TKey> : ReadOnlyKeyCollection<TKey>, IAsReadOnly<ReadOnlyKeyCollection<TKey>>
    {
        /// <summary>
        /// Removes a given key from the collection of keys.
        /// </summary>
        /// <param name="key">The key to remove.</param>
        public abstract bool Remove(TKey key);

        /// <summary>
        /// Removes all keys from the collection.
        /// </summary>
        public abstract void Clear();

        /// <inheritdoc/>
        public ReadOnlyKeyCollection<TKey> AsReadOnly()
        {
            // The wrapper refers to this collection, so removals here show through it while the
            // wrapper offers no way to remove.
            return new ReadOnlyKeyCollectionWrapper(this);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="RemovableKeyCollection{TKey}"/> class.
        /// </summary>
        protected RemovableKeyCollection()
        {

        }

        /// <summary>
        /// Forwards reads to the removable collection and keeps its comparer, so Contains and
        /// ValueEquals behave the same as on the source.
        /// </summary>
        private class ReadOnlyKeyCollectionWrapper : ReadOnlyKeyCollection<TKey>
        {
            private RemovableKeyCollection<TKey> KeyCollection { get; }

            public ReadOnlyKeyCollectionWrapper(RemovableKeyCollection<TKey> removableKeyCollection)
            {
                this.KeyCollection = removableKeyCollection;
            }

            public override int Count => KeyCollection.Count;

            public override IEqualityComparer<TKey> KeyComparer => KeyCollection.KeyComparer;

            public override bool Contains(TKey key)
            {
                return KeyCollection.Contains(key);
            }

            public override IEnumerator<TKey> GetEnumerator()
            {
                return KeyCollection.GetEnumerator();
            }
        }
    }
}
