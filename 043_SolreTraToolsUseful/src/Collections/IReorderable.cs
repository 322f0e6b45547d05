/*
 * Declares in-place reordering by position or by value. IndexOf and Count let callers find valid
 * indexes for Reorder and Swap.
 */
namespace SolreTra.Tools.Useful.Collections
{
    public interface IReorderable<T>
    {
        int Count { get; }
        void Reorder(int index, int destinationIndex);
        int IndexOf(T value);
        void MoveToFirst(T value);
        void MoveIndexToFirst(int index);
        void MoveToLast(T value);
        void MoveIndexToLast(int index);
        void Reverse();
        void Swap(int i, int j);
    }
}
