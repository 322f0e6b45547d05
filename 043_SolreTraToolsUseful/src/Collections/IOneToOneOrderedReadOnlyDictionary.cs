/*
 * Declares the read-only face of the ordered one-to-one dictionary. It offers lookups, Contains on
 * a key-value pair and ordered read-only Keys, with no member that adds, sets or removes.
 */
using System;
using System.Collections.Generic;
using SolreTra.Tools.Useful.Common;

namespace SolreTra.Tools.Useful.Collections
{
    public interface IOneToOneOrderedReadOnlyDictionary<TKey, TValue> :
        IEnumerable<KeyValuePair<TKey, TValue>>,
        IValueEquatable<IOneToOneOrderedReadOnlyDictionary<TKey, TValue>>,
        IValueEquatable<IOneToOneOrderedDictionary<TKey, TValue>>,
        IShallowCopyable<IOneToOneOrderedDictionary<TKey, TValue>>
    {
        #region Properties

        IEqualityComparer<TKey> KeyComparer { get; }
        IEqualityComparer<TValue> ValueComparer { get; }
        IIndexableEnumerable<KeyValuePair<TKey, TValue>> Items { get; }

        TValue this[TKey key] { get; }

        int Count { get; }
        ReadOnlyOrderedKeyCollection<TKey> Keys { get; }

        #endregion

        #region Methods

        bool Contains(TKey key, TValue value);
        bool TryGetValue(TKey key, out TValue value);

        IOneToOneOrderedDictionary<TKey, TValue> Subset(SubsetKeyOrder keyOrder, params TKey[] keys);
        IOneToOneOrderedDictionary<TKey, TValue> Subset(Func<TKey, int, bool> predicate);

        #endregion
    }
}
