/*
 * Declares an ordered variant of the one-to-one dictionary. It is only enumerable, not an
 * IDictionary, so its indexer, Count and Clear need no new. Position matters here: Insert places a
 * pair at an index, and Items exposes the pairs as an indexable sequence.
 */
using System;
using System.Collections.Generic;
using SolreTra.Tools.Useful.Common;

namespace SolreTra.Tools.Useful.Collections
{
    public interface IOneToOneOrderedDictionary<TKey, TValue> :
        IEnumerable<KeyValuePair<TKey, TValue>>,
        IAsReadOnly<IOneToOneOrderedReadOnlyDictionary<TKey, TValue>>,
        IValueEquatable<IOneToOneOrderedDictionary<TKey, TValue>>,
        IValueEquatable<IOneToOneOrderedReadOnlyDictionary<TKey, TValue>>,
        IShallowCopyable<IOneToOneOrderedDictionary<TKey, TValue>>
    {
        #region Properties

        IEqualityComparer<TKey> KeyComparer { get; }
        IEqualityComparer<TValue> ValueComparer { get; }
        IIndexableEnumerable<KeyValuePair<TKey, TValue>> Items { get; }

        TValue this[TKey key] { get; set; }

        int Count { get; }
        RemovableOrderedKeyCollection<TKey> Keys { get; }

        #endregion

        #region Methods

        void AddRange(IEnumerable<KeyValuePair<TKey, TValue>> enumerable);
        void AddRange(params (TKey key, TValue value)[] pairs);
        void Add(TKey key, TValue value);

        void Clear();
        bool Contains(TKey key, TValue value);
        void Insert(int index, TKey key, TValue value);

        bool TryGetValue(TKey key, out TValue value);

        /// <summary>
        /// keyOrder chooses between SourceCollectionOrder and RequestedOrder for the keys of the
        /// returned subset.
        /// </summary>
        IOneToOneOrderedDictionary<TKey, TValue> Subset(SubsetKeyOrder keyOrder, params TKey[] keys);
        /// <summary>
        /// Unlike the unordered Subset, this predicate receives an int along with each key.
        /// </summary>
        IOneToOneOrderedDictionary<TKey, TValue> Subset(Func<TKey, int, bool> predicate);

        #endregion
    }
}
