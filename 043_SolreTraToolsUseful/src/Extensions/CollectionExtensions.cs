namespace SolreTra.Tools.Useful.Extensions
{
    using System.Collections.Generic;
    using SolreTra.Tools.Useful.Collections;

    /// <summary>
    /// Extensions for collections and lists.
    /// </summary>
    public static class CollectionExtensions
    {
        /// <summary>
        /// Adds each of <paramref name="items"/> to the collection.
        /// </summary>
        public static void AddRange<T>(this ICollection<T> collection, IEnumerable<T> items)
        {
            foreach (var item in items)
            {
                collection.Add(item);
            }
        }

        /// <summary>
        /// Copies the items into a new array.
        /// </summary>
        public static T[] Copy<T>(this ICollection<T> collection)
        {
            var array = new T[collection.Count];
            collection.CopyTo(array, 0);
            return array;
        }

        /// <summary>
        /// Gives a live indexable view of the list.
        /// </summary>
        public static IIndexableEnumerable<T> WrapWithIndexing<T>(this IList<T> list) => new IndexableEnumerableWrapperForIList<T>(list);
    }
}
