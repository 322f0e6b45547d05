/*
 * Declares the read-only face of the unordered one-to-one dictionary. It exposes lookups, both
 * comparers and read-only Keys, but no member that adds, sets or removes.
 */
using System;
using System.Collections.Generic;
using SolreTra.Tools.Useful.Common;

namespace SolreTra.Tools.Useful.Collections
{
    public interface IOneToOneReadOnlyDictionary<TKey, TValue> :
        IEnumerable<KeyValuePair<TKey, TValue>>,
        IValueEquatable<IOneToOneReadOnlyDictionary<TKey, TValue>>,
        IValueEquatable<IOneToOneDictionary<TKey, TValue>>,
        IShallowCopyable<IOneToOneDictionary<TKey, TValue>>
    {
        #region Properties

        IEqualityComparer<TKey> KeyComparer { get; }
        IEqualityComparer<TValue> ValueComparer { get; }
        ReadOnlyKeyCollection<TKey> Keys { get; }

        TValue this[TKey key] { get; }

        int Count { get; }

        #endregion

        #region Methods

        bool TryGetValue(TKey key, out TValue value);

        IOneToOneDictionary<TKey, TValue> Subset(params TKey[] keys);
        IOneToOneDictionary<TKey, TValue> Subset(Func<TKey, bool> predicate);

        #endregion
    }
}
