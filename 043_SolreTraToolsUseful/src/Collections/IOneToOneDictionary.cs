/*
 * Declares a mutable dictionary contract that is also a full IDictionary and adds a value comparer
 * alongside the key comparer. It pairs with a read-only counterpart: AsReadOnly yields that view,
 * and ValueEquals accepts either form.
 */
using System;
using System.Collections.Generic;
using SolreTra.Tools.Useful.Common;

namespace SolreTra.Tools.Useful.Collections
{
    public interface IOneToOneDictionary<TKey, TValue> :
        IValueEquatable<IOneToOneDictionary<TKey, TValue>>,
        IValueEquatable<IOneToOneReadOnlyDictionary<TKey, TValue>>,
        IAsReadOnly<IOneToOneReadOnlyDictionary<TKey, TValue>>,
        IShallowCopyable<IOneToOneDictionary<TKey, TValue>>,
        IDictionary<TKey, TValue>
    {
        #region Properties

        IEqualityComparer<TKey> KeyComparer { get; }
        IEqualityComparer<TValue> ValueComparer { get; }
        /// <summary>
        /// Hides IDictionary's ICollection&lt;TKey&gt; Keys with a RemovableKeyCollection type. The
        /// indexer, Count and Clear below are likewise redeclared with new, so callers of this
        /// interface see one member each.
        /// </summary>
        RemovableKeyCollection<TKey> Keys { get; }

        new TValue this[TKey key] { get; set; }

        new int Count { get; }

        #endregion

        #region Methods

        void Add(TKey key, TValue value);
        void AddRange(params (TKey key, TValue value)[] pairs);
        void AddRange(IEnumerable<KeyValuePair<TKey, TValue>> entries);

        bool TryGetValue(TKey key, out TValue value);
        new void Clear();

        IOneToOneDictionary<TKey, TValue> Subset(params TKey[] keys);
        IOneToOneDictionary<TKey, TValue> Subset(Func<TKey, bool> predicate);

        #endregion
    }
}
