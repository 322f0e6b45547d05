namespace SolreTra.Tools.Useful.Collections
{
    /// <summary>
    /// An ordered key collection to which keys can also be added and inserted.
    /// </summary>
    public abstract class ModifiableOrderedKeyCollection<TKey> : RemovableOrderedKeyCollection<TKey>
    {
        /// <summary>
        /// Adds the key at the end; returns false when it is already there.
        /// </summary>
        public abstract bool Add(TKey key);

        /// <summary>
        /// Inserts the key at the index.
        /// </summary>
        public abstract void Insert(int index, TKey key);
    }
}
