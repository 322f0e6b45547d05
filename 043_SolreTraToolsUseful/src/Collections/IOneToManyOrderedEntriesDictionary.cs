/*
 * Declares a mutable contract that keeps key-value pairs as one ordered sequence of KeyValuePair
 * entries rather than grouping them per key. Positions in members such as Insert, RemoveAt,
 * GetRange and Sort count across all entries, which Items exposes as an indexable sequence. The
 * key indexer and TryGetValues still return the values for a single key. Searching and sorting
 * take a Comparison over whole pairs.
 */
using System.Collections.Generic;

using SolreTra.Tools.Useful.Common;

namespace SolreTra.Tools.Useful.Collections {
    public interface IOneToManyOrderedEntriesDictionary<TKey, TValue> :
        IEnumerable<KeyValuePair<TKey, TValue>>, IShallowCopyable<IOneToManyOrderedEntriesDictionary<TKey, TValue>>,
        IReorderable<KeyValuePair<TKey, TValue>>, IAsReadOnly<IOneToManyOrderedEntriesReadOnlyDictionary<TKey, TValue>>,
        IValueEquatable<IOneToManyOrderedEntriesDictionary<TKey, TValue>>, IValueHashable,
        IValueEquatable<IOneToManyOrderedEntriesReadOnlyDictionary<TKey, TValue>> {
        IEqualityComparer<TKey> KeyComparer { get; }
        IEqualityComparer<TValue> ValueComparer { get; }
        IEnumerable<TValue> this[TKey key] { get; }
        IIndexableEnumerable<KeyValuePair<TKey, TValue>> Items { get; }
        /// <summary>
        /// Keys is a RemovableKeyCollection rather than the ModifiableKeyCollection of
        /// IOneToManyDictionary.
        /// </summary>
        RemovableKeyCollection<TKey> Keys { get; }

        void Add(TKey key, TValue value);
        void AddRange(IEnumerable<KeyValuePair<TKey, TValue>> entries);
        void AddRange(params (TKey Key, TValue Value)[] pairs);
        /// <summary>
        /// The pair is compared using a Comparison over KeyValuePair values, so keys, values or
        /// both can decide the order, but the entries must already be sorted by that same
        /// comparison.
        /// </summary>
        int BinarySearch(int startIndex, int count, KeyValuePair<TKey, TValue> pair,
            System.Comparison<KeyValuePair<TKey, TValue>> comparison);
        int BinarySearch(KeyValuePair<TKey, TValue> pair,
            System.Comparison<KeyValuePair<TKey, TValue>> comparison);
        bool Contains(TKey key, TValue value);
        void Clear();
        bool Find(System.Func<KeyValuePair<TKey, TValue>, bool> match, out KeyValuePair<TKey, TValue> result);
        IEquatableList<KeyValuePair<TKey, TValue>> FindAll(System.Func<KeyValuePair<TKey, TValue>, bool> match);
        int FindLastIndex(int startIndex, int count, System.Func<KeyValuePair<TKey, TValue>, bool> match);
        int FindLastIndex(int startIndex, System.Func<KeyValuePair<TKey, TValue>, bool> match);
        int FindLastIndex(System.Func<KeyValuePair<TKey, TValue>, bool> match);
        IEquatableList<KeyValuePair<TKey, TValue>> GetRange(int startIndex, int count);
        int IndexOf(TKey key, TValue value);
        int IndexOf(TKey key, TValue value, int startIndex);
        int IndexOf(TKey key, TValue value, int startIndex, int count);
        /// <summary>
        /// The index comes before the key because it is a position in the whole entry sequence, not
        /// in one key's values.
        /// </summary>
        void Insert(int index, TKey key, TValue value);
        int LastIndexOf(TKey key, TValue value);
        int LastIndexOf(TKey key, TValue value, int startIndex);
        int LastIndexOf(TKey key, TValue value, int startIndex, int count);
        bool Remove(TKey key, TValue value);
        bool RemoveAll(TKey key, TValue value);
        void RemoveAt(int index);
        void RemoveRange(int startIndex, int count);
        void Reverse(int startIndex, int count);
        void Sort(int startIndex, int count, System.Comparison<KeyValuePair<TKey, TValue>> comparison);
        void Sort(System.Comparison<KeyValuePair<TKey, TValue>> comparison);
        /// <summary>
        /// The predicate receives each entry together with an int.
        /// </summary>
        IOneToManyOrderedEntriesDictionary<TKey, TValue> Subset(System.Func<KeyValuePair<TKey, TValue>, int, bool> predicate);
        bool TryGetValues(TKey key, out IEquatableList<TValue> values);
    }
}
