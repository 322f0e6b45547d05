/*
 * Declares the query-only side of the ordered entries dictionary, with the same key lookups,
 * searches and range reads over one ordered sequence of KeyValuePair entries. It declares no
 * members that add, remove or reorder entries. It compares by value with both the mutable and
 * read-only forms, and its shallow copy and Subset both produce the mutable
 * IOneToManyOrderedEntriesDictionary.
 */
using System.Collections;
using System.Collections.Generic;

using SolreTra.Tools.Useful.Common;

namespace SolreTra.Tools.Useful.Collections {
    public interface IOneToManyOrderedEntriesReadOnlyDictionary<TKey, TValue> : IShallowCopyable<IOneToManyOrderedEntriesDictionary<TKey, TValue>>,
        IEnumerable<KeyValuePair<TKey, TValue>>, IValueEquatable<IOneToManyOrderedEntriesDictionary<TKey, TValue>>, IValueHashable,
        IValueEquatable<IOneToManyOrderedEntriesReadOnlyDictionary<TKey, TValue>> {
        IEqualityComparer<TKey> KeyComparer { get; }
        IEqualityComparer<TValue> ValueComparer { get; }
        int Count { get; }
        IEnumerable<TValue> this[TKey key] { get; }
        IIndexableEnumerable<KeyValuePair<TKey, TValue>> Items { get; }
        /// <summary>
        /// Keys is a ReadOnlyKeyCollection, in place of the RemovableKeyCollection of the mutable
        /// form.
        /// </summary>
        ReadOnlyKeyCollection<TKey> Keys { get; }

        /// <summary>
        /// startIndex and count limit the search to a range of the entry sequence. That range must
        /// be ordered by the same comparison for the result to be meaningful.
        /// </summary>
        int BinarySearch(int startIndex, int count, KeyValuePair<TKey, TValue> pair,
            System.Comparison<KeyValuePair<TKey, TValue>> comparison);
        int BinarySearch(KeyValuePair<TKey, TValue> pair,
            System.Comparison<KeyValuePair<TKey, TValue>> comparison);
        bool Contains(TKey key, TValue value);
        bool Find(System.Func<KeyValuePair<TKey, TValue>, bool> match,
            out KeyValuePair<TKey, TValue> result);
        IEquatableList<KeyValuePair<TKey, TValue>> FindAll(System.Func<KeyValuePair<TKey, TValue>, bool> match);
        int FindLastIndex(int startIndex, int count, System.Func<KeyValuePair<TKey, TValue>, bool> match);
        int FindLastIndex(int startIndex, System.Func<KeyValuePair<TKey, TValue>, bool> match);
        int FindLastIndex(System.Func<KeyValuePair<TKey, TValue>, bool> match);
        IEquatableList<KeyValuePair<TKey, TValue>> GetRange(int startIndex, int count);
        int IndexOf(TKey key, TValue value);
        int IndexOf(TKey key, TValue value, int startIndex);
        int IndexOf(TKey key, TValue value, int startIndex, int count);
        int LastIndexOf(TKey key, TValue value);
        int LastIndexOf(TKey key, TValue value, int startIndex);
        int LastIndexOf(TKey key, TValue value, int startIndex, int count);
        /// <summary>
        /// The predicate receives each entry together with an int.
        /// </summary>
        IOneToManyOrderedEntriesDictionary<TKey, TValue> Subset(System.Func<KeyValuePair<TKey, TValue>, int, bool> predicate);
        bool TryGetValues(TKey key, out IEquatableList<TValue> values);
    }
}
