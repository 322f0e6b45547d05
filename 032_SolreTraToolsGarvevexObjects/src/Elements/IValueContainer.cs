/*
 * Declares an integer-indexed container of values, with lookup, count, delete, insert, saving and
 * restoring each child's state, and creation of fresh parent wrappers.
 */
namespace SolreTra.Tools.Garvevex.Objects.Elements
{
    public interface IValueContainer
    {
        IValue this[int indexer] { get; set; }

        int Count { get; }
        bool Contains(int indexer);

        void Delete(int indexer);

        bool PruneOnDefault { get; }

        IValueParent CreateValueParent(int indexer);

        ElementState GetChildContent(int indexer);

        void SetChildContent(int indexer, ElementState content);

        void Insert(int indexer, IValue value);

        System.Collections.Generic.IEnumerable<int> GetIndexers();
    }
}
