/*
 * Declares a mutable contract in which each key maps to an ordered list of values, so the values
 * under a key can be indexed, searched, inserted, reversed and sorted. Most per-key members take
 * the key first, followed by the parameters of the IEquatableList<T> member with the same name,
 * such as IndexOf(key, value, startIndex, count). Items exposes the key groups as an indexable
 * sequence of KeyMultiValuePair entries.
 */
using System.Collections.Generic;

using SolreTra.Tools.Useful.Common;

namespace SolreTra.Tools.Useful.Collections {
    public interface IOneToManyOrderedDictionary<TKey, TValue> : IValueEquatable<IOneToManyOrderedDictionary<TKey, TValue>>,
        IValueHashable, IValueEquatable<IOneToManyOrderedReadOnlyDictionary<TKey, TValue>>,
        IEnumerable<KeyMultiValuePair<TKey, TValue>>,
        IAsReadOnly<IOneToManyOrderedReadOnlyDictionary<TKey, TValue>>,
        IShallowCopyable<IOneToManyOrderedDictionary<TKey, TValue>> {
        IEqualityComparer<TKey> KeyComparer { get; }
        IEqualityComparer<TValue> ValueComparer { get; }
        /// <summary>
        /// Returns an IIndexableEnumerable, so the values of one key can be read by position as
        /// well as enumerated.
        /// </summary>
        IIndexableEnumerable<TValue> this[TKey key] { get; }
        IIndexableEnumerable<KeyMultiValuePair<TKey, TValue>> Items { get; }
        ModifiableOrderedKeyCollection<TKey> Keys { get; }
        int Count { get; }

        /// <summary>
        /// Returns void, unlike the bool-returning Add of IOneToManyDictionary.
        /// </summary>
        void Add(TKey key, TValue value);
        void AddRange(IEnumerable<KeyValuePair<TKey, TValue>> entries);
        void AddRange(TKey key, IEnumerable<TValue> values, bool addEmptyKey = false);
        void AddRange(params (TKey Key, TValue Value)[] pairs);
        /// <summary>
        /// Each search runs over the value list of the given key, and the index-and-count overload
        /// narrows the search to a range of that list.
        /// </summary>
        int BinarySearch(TKey key, TValue value);
        int BinarySearch(TKey key, TValue value, IComparer<TValue> valueComparer);
        int BinarySearch(TKey key, int index, int count, TValue value, IComparer<TValue> valueComparer);
        void Clear();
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
        void Insert(TKey key, int index, TValue value);
        /// <summary>
        /// addEmptyKey defaults to false, matching AddRange, while the removal members below
        /// default removeEmptyKey to true.
        /// </summary>
        void InsertRange(TKey key, int index, IEnumerable<TValue> values, bool addEmptyKey = false);
        int LastIndexOf(TKey key, TValue value);
        int LastIndexOf(TKey key, TValue value, int startIndex);
        int LastIndexOf(TKey key, TValue value, int startIndex, int count);
        bool Remove(TKey key, TValue value, bool removeEmptyKey = true);
        void RemoveAt(TKey key, int index, bool removeEmptyKey = true);
        void RemoveRange(TKey key, int index, int count, bool removeEmptyKey = true);
        void Reverse(TKey key);
        void Reverse(TKey key, int startIndex, int count);
        void Sort(TKey key);
        void Sort(TKey key, System.Comparison<TValue> comparison);
        void Sort(TKey key, IComparer<TValue> comparer);
        void Sort(TKey key, int index, int count, IComparer<TValue> comparer);
        /// <summary>
        /// Returns a mutable dictionary for the given keys and takes a SubsetKeyOrder argument,
        /// while the predicate overload receives each key together with an int.
        /// </summary>
        IOneToManyOrderedDictionary<TKey, TValue> Subset(SubsetKeyOrder keyOrder, params TKey[] keys);
        IOneToManyOrderedDictionary<TKey, TValue> Subset(System.Func<TKey, int, bool> predicate);
        bool TryGetValues(TKey key, out IEquatableList<TValue> values);
    }
}
