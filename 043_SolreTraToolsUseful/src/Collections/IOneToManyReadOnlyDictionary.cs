/*
 * Declares the query-only side of the one-to-many dictionary, offering keyed lookups of value sets
 * with value equality and hashing. Its shallow copy and both Subset overloads produce the mutable
 * IOneToManyDictionary.
 */
using System.Collections.Generic;

using SolreTra.Tools.Useful.Common;

namespace SolreTra.Tools.Useful.Collections {
    public interface IOneToManyReadOnlyDictionary<TKey, TValue> : IEnumerable<KeyMultiValuePair<TKey, TValue>>,
        IValueEquatable<IOneToManyReadOnlyDictionary<TKey, TValue>>, IValueHashable,
        IValueEquatable<IOneToManyDictionary<TKey, TValue>>, IShallowCopyable<IOneToManyDictionary<TKey, TValue>> {
        IEqualityComparer<TKey> KeyComparer { get; }
        IEqualityComparer<TValue> ValueComparer { get; }
        IEnumerable<TValue> this[TKey key] { get; }
        int Count { get; }
        /// <summary>
        /// Keys is a ReadOnlyKeyCollection instead of the ModifiableKeyCollection of the mutable
        /// form.
        /// </summary>
        ReadOnlyKeyCollection<TKey> Keys { get; }

        bool Contains(TKey key, TValue value);
        bool TryGetValues(TKey key, out IEquatableSet<TValue> value);
        IOneToManyDictionary<TKey, TValue> Subset(params TKey[] keys);
        IOneToManyDictionary<TKey, TValue> Subset(System.Func<TKey, bool> predicate);
    }
}
