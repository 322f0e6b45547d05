/*
 * Stores key-to-value entries in one inner Dictionary built with the chosen key comparer, and adds
 * value-based equality and hashing on top through a separate value comparer. Mutation and lookup
 * are forwarded to that inner Dictionary. AddRange checks the whole batch before adding anything.
 * The Keys collection wraps the same instance, so removing or clearing through it changes the
 * dictionary. ValueEquals from either interface goes into one private routine through a TryGet
 * delegate, and GetValueHashCode mixes the pairs so their order does not count, matching that
 * equality.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using SolreTra.Tools.Useful.Common;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Useful.Extensions.Exceptions;

namespace SolreTra.Tools.Useful.Collections
{
    /// <summary>
    /// A dictionary that maps each key to one value, with chosen key and value comparers.
    /// </summary>
    [DebuggerDisplay("Count = {Count}")]
    public class OneToOneDictionary<TKey, TValue> : IOneToOneDictionary<TKey, TValue>
    {
        /// <summary>
        /// Single store for all entries. It is built with KeyComparer, so every lookup, Add and
        /// Remove uses that comparer, and the Keys view reads and changes this same instance.
        /// </summary>
        private readonly Dictionary<TKey, TValue> data;

        public IEqualityComparer<TKey> KeyComparer { get; }

        public IEqualityComparer<TValue> ValueComparer { get; }

        public RemovableKeyCollection<TKey> Keys { get; }

        public OneToOneDictionary(IEqualityComparer<TKey> keyComparer = null, IEqualityComparer<TValue> valueComparer = null)
        {
            // A null argument falls back to the value-equality default for the type. KeyComparer
            // must be set before the Dictionary below is built from it.
            KeyComparer = keyComparer ?? ValueEquatableEqualityComparer<TKey>.Instance;
            ValueComparer = valueComparer ?? ValueEquatableEqualityComparer<TValue>.Instance;
            data = new Dictionary<TKey, TValue>(KeyComparer);
            Keys = new OneToOneRemovableKeyCollection(data);
        }

        /// <summary>
        /// The null check runs inside the base-call arguments because source.KeyComparer is read
        /// there. The copy takes both comparers of source, then AddRange checks the source entries
        /// against the still-empty store.
        /// </summary>
        public OneToOneDictionary(IOneToOneDictionary<TKey, TValue> source)
            : this(source.ThrowOnNullArgument(nameof(source)).KeyComparer, source.ValueComparer)
        {
            AddRange(source);
        }

        /// <summary>
        /// Reading a missing key throws, as Dictionary does. Writing adds the key or overwrites its
        /// value, unlike Add.
        /// </summary>
        public TValue this[TKey key] { get => data[key]; set => data[key] = value; }

        public int Count => data.Count;

        /// <summary>
        /// Throws ArgumentException when the key is already present under KeyComparer.
        /// </summary>
        public void Add(TKey key, TValue value) => data.Add(key, value);

        public void AddRange(params (TKey key, TValue value)[] pairs)
        {
            pairs.ThrowOnNullArgument(nameof(pairs));
            AddRange(pairs.Select(p => new KeyValuePair<TKey, TValue>(p.key, p.value)));
        }

        public void AddRange(IEnumerable<KeyValuePair<TKey, TValue>> entries)
        {
            entries.ThrowOnNullArgument(nameof(entries));
            // Every key is checked before any is added, so a rejected call changes nothing.
            var keys = new HashSet<TKey>(data.Keys, KeyComparer);
            // The entries are materialised once because they are walked twice; a lazy sequence
            // could otherwise yield different items the second time.
            var list = entries.ToList();
            foreach (var entry in list)
            {
                // The set starts with the stored keys, so a clash with the store and a clash
                // within the batch both fail. With stored {a}, entries [b, a] throw at a, and [b,
                // b] throw at the second b.
                if (!keys.Add(entry.Key))
                {
                    throw new ArgumentException("An entry with the same key has already been added or will have been added by this method.", nameof(entries));
                }
            }

            foreach (var entry in list)
            {
                data.Add(entry.Key, entry.Value);
            }
        }

        public bool TryGetValue(TKey key, out TValue value) => data.TryGetValue(key, out value);

        public bool ContainsKey(TKey key) => data.ContainsKey(key);

        public bool Remove(TKey key) => data.Remove(key);

        public void Clear() => data.Clear();

        public IOneToOneDictionary<TKey, TValue> Subset(params TKey[] keys)
        {
            keys.ThrowOnNullArgument(nameof(keys));
            var result = new OneToOneDictionary<TKey, TValue>(KeyComparer, ValueComparer);
            foreach (var key in keys)
            {
                // Keys that are not present are skipped. The indexer setter, not Add, lets a key
                // repeated in keys just write the same entry again. The result keeps this
                // dictionary's comparers.
                if (data.TryGetValue(key, out var value))
                {
                    result[key] = value;
                }
            }

            return result;
        }

        public IOneToOneDictionary<TKey, TValue> Subset(Func<TKey, bool> predicate)
        {
            predicate.ThrowOnNullArgument(nameof(predicate));
            // The matching keys are copied into an array before Subset builds the result, so the
            // predicate runs once per key.
            return Subset(data.Keys.Where(predicate).ToArray());
        }

        /// <summary>
        /// A null other becomes a null delegate and a null comparer, which the private overload
        /// never uses because it returns false first.
        /// </summary>
        public bool ValueEquals(IOneToOneDictionary<TKey, TValue> other) => ValueEquals(other, other?.Count ?? 0, other == null ? null : (TKey k, out TValue v) => other.TryGetValue(k, out v), other?.ValueComparer);

        public bool ValueEquals(IOneToOneReadOnlyDictionary<TKey, TValue> other) => ValueEquals(other, other?.Count ?? 0, other == null ? null : (TKey k, out TValue v) => other.TryGetValue(k, out v), other?.ValueComparer);

        /// <summary>
        /// A custom delegate is needed because Func cannot carry the out parameter of TryGetValue.
        /// </summary>
        private delegate bool TryGet(TKey key, out TValue value);

        private bool ValueEquals(object other, int count, TryGet tryGet, IEqualityComparer<TValue> otherValueComparer)
        {
            // A differing count rejects before any lookup. With equal counts, each lookup goes
            // through the other side's TryGetValue and so through its key comparer.
            if (other == null || count != Count)
            {
                return false;
            }

            // Order does not count: each key must be in the other dictionary with an equal value.
            var valueComparer = new MultiEqualityComparer<TValue>(ValueComparer, otherValueComparer);
            // Values are compared with a MultiEqualityComparer built from this side's and the
            // other side's value comparer.
            foreach (var pair in data)
            {
                if (!tryGet(pair.Key, out var otherValue) || !valueComparer.Equals(pair.Value, otherValue))
                {
                    return false;
                }
            }

            return true;
        }

        public int GetValueHashCode()
        {
            // XOR of the pairs, so the order of the entries does not count, as in ValueEquals.
            var hash = -1753284537;
            foreach (var pair in data)
            {
                // Multiplying the key hash before adding the value hash keeps a pair (x, y) apart
                // from (y, x). An empty dictionary hashes to the seed.
                hash ^= (KeyComparer.GetHashCode(pair.Key) * -1521134295) + ValueComparer.GetHashCode(pair.Value);
            }

            return hash;
        }

        /// <summary>
        /// The wrapper is given this instance, not a copy of the entries.
        /// </summary>
        public IOneToOneReadOnlyDictionary<TKey, TValue> AsReadOnly() => new OneToOneReadOnlyDictionaryWrapper<TKey, TValue>(this);

        /// <summary>
        /// Goes through the copy constructor, so the copy keeps both comparers but has its own
        /// store.
        /// </summary>
        public IOneToOneDictionary<TKey, TValue> Copy() => new OneToOneDictionary<TKey, TValue>(this);

        public IEnumerator<KeyValuePair<TKey, TValue>> GetEnumerator() => data.GetEnumerator();

        IEnumerator IEnumerable.GetEnumerator() => data.GetEnumerator();

        /// <summary>
        /// The IDictionary view hands out the inner Dictionary's own key and value collections.
        /// </summary>
        ICollection<TKey> IDictionary<TKey, TValue>.Keys => data.Keys;

        ICollection<TValue> IDictionary<TKey, TValue>.Values => data.Values;

        bool ICollection<KeyValuePair<TKey, TValue>>.IsReadOnly => false;

        void ICollection<KeyValuePair<TKey, TValue>>.Add(KeyValuePair<TKey, TValue> item) => Add(item.Key, item.Value);

        /// <summary>
        /// A pair counts only when its key is present and the stored value equals item.Value under
        /// ValueComparer.
        /// </summary>
        bool ICollection<KeyValuePair<TKey, TValue>>.Contains(KeyValuePair<TKey, TValue> item)
            => data.TryGetValue(item.Key, out var value) && ValueComparer.Equals(value, item.Value);

        void ICollection<KeyValuePair<TKey, TValue>>.CopyTo(KeyValuePair<TKey, TValue>[] array, int arrayIndex)
            => ((ICollection<KeyValuePair<TKey, TValue>>)data).CopyTo(array, arrayIndex);

        /// <summary>
        /// Removes the entry only when both key and value match. A pair whose value differs leaves
        /// the entry in place and returns false.
        /// </summary>
        bool ICollection<KeyValuePair<TKey, TValue>>.Remove(KeyValuePair<TKey, TValue> item)
            => ((ICollection<KeyValuePair<TKey, TValue>>)this).Contains(item) && data.Remove(item.Key);

        /// <summary>
        /// A key view with no Add. Every member forwards to the shared Dictionary, so counts and
        /// contents follow the owner, and Remove or Clear change it.
        /// </summary>
        private class OneToOneRemovableKeyCollection : RemovableKeyCollection<TKey>
        {
            private Dictionary<TKey, TValue> Source { get; }

            public OneToOneRemovableKeyCollection(Dictionary<TKey, TValue> source)
            {
                Source = source;
            }

            public override int Count => Source.Count;

            /// <summary>
            /// Source.Comparer is the comparer the owner built the Dictionary with, so it matches
            /// the owner's KeyComparer.
            /// </summary>
            public override IEqualityComparer<TKey> KeyComparer => Source.Comparer;

            public override bool Contains(TKey key) => Source.ContainsKey(key);

            public override IEnumerator<TKey> GetEnumerator() => Source.Keys.GetEnumerator();

            public override bool Remove(TKey key) => Source.Remove(key);

            public override void Clear() => Source.Clear();
        }
    }
}
