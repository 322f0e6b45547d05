namespace SolreTra.Tools.Useful.Extensions
{
    using System.Collections.Generic;
    using SolreTra.Tools.Useful.Exceptions;

    /// <summary>
    /// Extension methods for <see cref="IList{T}"/>.
    /// </summary>
    public static class IListExtensions
    {
        /// <summary>
        /// Moves the item at <paramref name="index"/> so that it ends at <paramref name="destinationIndex"/>.
        /// </summary>
        public static void Reorder<T>(this IList<T> list, int index, int destinationIndex)
        {
            Ensure.IndexInCollection(nameof(index), index, list.Count);
            Ensure.IndexInCollection(nameof(destinationIndex), destinationIndex, list.Count);
            var item = list[index];
            list.RemoveAt(index);
            list.Insert(destinationIndex, item);
        }
    }
}
