/*
 * Declares the query-only side of the ordered one-to-many dictionary, in which each key has an
 * ordered list of values that can be indexed, searched and sliced but that this interface gives no
 * way to change. It compares by value with both the read-only and mutable forms, and both Subset
 * overloads return the mutable IOneToManyOrderedDictionary.
 */
using System.Collections.Generic;

using SolreTra.Tools.Useful.Common;

namespace SolreTra.Tools.Useful.Collections {
    public interface IOneToManyOrderedReadOnlyDictionary<TKey, TValue> : IEnumerable<KeyMultiValuePair<TKey, TValue>>,
        IValueEquatable<IOneToManyOrderedReadOnlyDictionary<TKey, TValue>>, IValueHashable,
        IValueEquatable<IOneToManyOrderedDictionary<TKey, TValue>> {
        IEqualityComparer<TKey> KeyComparer { get; }
        IEqualityComparer<TValue> ValueComparer { get; }
        IIndexableEnumerable<TValue> this[TKey key] { get; }
        IIndexableEnumerable<KeyMultiValuePair<TKey, TValue>> Items { get; }
        /// <summary>
        /// Keys is a ReadOnlyOrderedKeyCollection rather than the mutable
        /// ModifiableOrderedKeyCollection.
        /// </summary>
        ReadOnlyOrderedKeyCollection<TKey> Keys { get; }

        int BinarySearch(TKey key, TValue value);
        int BinarySearch(TKey key, TValue value, IComparer<TValue> valueComparer);
        /// <summary>
        /// The index and count narrow the search to part of the key's value list. The value
        /// comparer orders only values, because the key has already chosen the list.
        /// </summary>
        int BinarySearch(TKey key, int index, int count, TValue value, IComparer<TValue> valueComparer);
        bool Contains(TKey key, TValue value);
        bool Find(TKey key, System.Func<TValue, bool> match, out TValue result);
        IEquatableList<TValue> FindAll(TKey key, System.Func<TValue, bool> match);
        bool FindLast(TKey key, System.Func<TValue, bool> match, out TValue result);
        int FindLastIndex(TKey key, int startIndex, int count, System.Func<TValue, bool> match);
        int FindLastIndex(TKey key, int startIndex, System.Func<TValue, bool> match);
        int FindLastIndex(TKey key, System.Func<TValue, bool> match);
        IEquatableList<TValue> GetRange(TKey key, int startIndex, int count);
        int IndexOf(TKey key, TValue value);
        int IndexOf(TKey key, TValue value, int startIndex);
        int IndexOf(TKey key, TValue value, int startIndex, int count);
        int LastIndexOf(TKey key, TValue value);
        int LastIndexOf(TKey key, TValue value, int startIndex);
        int LastIndexOf(TKey key, TValue value, int startIndex, int count);
        /// <summary>
        /// Returns the key's values as an IEquatableList&lt;TValue&gt;.
        /// </summary>
        bool TryGetValues(TKey key, out IEquatableList<TValue> values);
        IOneToManyOrderedDictionary<TKey, TValue> Subset(SubsetKeyOrder keyOrder, params TKey[] keys);
        IOneToManyOrderedDictionary<TKey, TValue> Subset(System.Func<TKey, int, bool> predicate);
    }
}
