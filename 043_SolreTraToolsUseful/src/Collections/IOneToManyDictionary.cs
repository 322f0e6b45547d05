/*
 * Declares a mutable contract in which each key maps to a set of values, enumerated as
 * KeyMultiValuePair entries. It has separate key and value comparers, value equality and hashing,
 * shallow copying and a read-only view.
 */
using System.Collections.Generic;

using SolreTra.Tools.Useful.Common;

namespace SolreTra.Tools.Useful.Collections {
    public interface IOneToManyDictionary<TKey, TValue> : IEnumerable<KeyMultiValuePair<TKey, TValue>>,
        IAsReadOnly<IOneToManyReadOnlyDictionary<TKey, TValue>>, IValueEquatable<IOneToManyDictionary<TKey, TValue>>,
        IValueHashable, IValueEquatable<IOneToManyReadOnlyDictionary<TKey, TValue>>,
        IShallowCopyable<IOneToManyDictionary<TKey, TValue>> {
        IEqualityComparer<TKey> KeyComparer { get; }
        IEqualityComparer<TValue> ValueComparer { get; }
        IEnumerable<TValue> this[TKey key] { get; }
        int Count { get; }
        ModifiableKeyCollection<TKey> Keys { get; }

        bool Add(TKey key, TValue value);
        /// <summary>
        /// addEmptyKey defaults to false here, while the removeEmptyKey parameter of Remove
        /// defaults to true.
        /// </summary>
        bool AddRange(TKey key, IEnumerable<TValue> values, bool addEmptyKey = false);
        bool AddRange(params (TKey Key, TValue Value)[] pairs);
        bool AddRange(IEnumerable<KeyValuePair<TKey, TValue>> entries);
        void Clear();
        bool Contains(TKey key, TValue value);
        bool Remove(TKey key, TValue value, bool removeEmptyKey = true);
        /// <summary>
        /// Values come back as an IEquatableSet&lt;TValue&gt;, whereas the ordered dictionaries
        /// return an IEquatableList&lt;TValue&gt;.
        /// </summary>
        bool TryGetValues(TKey key, out IEquatableSet<TValue> value);
        IOneToManyDictionary<TKey, TValue> Subset(params TKey[] keys);
        IOneToManyDictionary<TKey, TValue> Subset(System.Func<TKey, bool> predicate);
    }
}
