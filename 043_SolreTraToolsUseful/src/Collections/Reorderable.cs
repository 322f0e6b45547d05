namespace SolreTra.Tools.Useful.Collections
{
    /// <summary>
    /// Operations built on the members of <see cref="IReorderable{T}"/>.
    /// </summary>
    public static class Reorderable
    {
        /// <summary>
        /// Swaps the items at <paramref name="i"/> and <paramref name="j"/> with two reorders.
        /// </summary>
        public static void Swap<T>(IReorderable<T> reorderable, int i, int j)
        {
            if (i == j)
            {
                return;
            }

            var low = i < j ? i : j;
            var high = i < j ? j : i;
            reorderable.Reorder(high, low);
            reorderable.Reorder(low + 1, high);
        }
    }
}
