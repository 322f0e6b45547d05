namespace SolreTra.Tools.Useful.Collections
{
    /// <summary>
    /// Represents an ordered collection of removable keys.
    /// </summary>
    /// <typeparam name="TKey">The key type.</typeparam>
    public abstract class RemovableOrderedKeyCollection<TKey> : OrderedKeyCollection<TKey>
    {
        /// <summary>
        /// Removes a key at a given index in the collection.
        /// </summary>
        /// <param name="index">The index of the key to remove.</param>
        public abstract void RemoveAt(int index);

        /// <summary>
        /// Removes a given key from the collection of keys.
        /// </summary>
        /// <param name="key">The key to remove.</param>
        public abstract bool Remove(TKey key);

        /// <summary>
        /// Removes all keys from the collection.
        /// </summary>
        public abstract void Clear();

        /// <summary>
        /// Initializes a new instance of the <see cref="RemovableOrderedKeyCollection{TKey}"/> class.
        /// </summary>
        protected RemovableOrderedKeyCollection()
        {

        }
    }
}
