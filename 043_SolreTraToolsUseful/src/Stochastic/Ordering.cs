/*
 * Shuffles a sequence in place by swapping each position, from the first to the second-to-last,
 * with a position drawn from itself onward. The List overload wraps the list and reuses that same
 * loop.
 */
using SolreTra.Tools.Useful.Collections;
using System.Collections.Generic;

namespace SolreTra.Tools.Useful.Stochastic
{
    /// <summary>
    /// Represents a helper class to randomize the order of an ordered sequence.
    /// </summary>
    public static class Ordering
    {
        public static void Randomize<T>(RandomSource random, IReorderable<T> reorderable)
        {
            int index;

            for (int i = 0; i < reorderable.Count - 1; i++)
            {
                index = random.GetInt32(i, reorderable.Count - 1);

                reorderable.Swap(i, index);
            }
        }

        public static void Randomize<T>(RandomSource random, List<T> list)
        {
            EquatableList<T> reorderable = new EquatableList<T>(EqualityComparer<T>.Default, list, false);

            // The cast makes this call bind to the IReorderable overload.
            Randomize(random, (IReorderable<T>)reorderable);
        }
    }
}
