namespace SolreTra.Tools.Useful.Collections
{
    /// <summary>
    /// A key collection to which keys can also be added.
    /// </summary>
    public abstract class ModifiableKeyCollection<TKey> : RemovableKeyCollection<TKey>
    {
        /// <summary>
        /// Adds the key; returns false when it is already there.
        /// </summary>
        public abstract bool Add(TKey key);
    }
}
