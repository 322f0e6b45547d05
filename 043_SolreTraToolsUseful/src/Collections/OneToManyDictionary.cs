/*
 * Stores a map from each key to a set of distinct values, with its own key and value comparers.
 * The private dictionary of sets holds all state; the Keys view wraps that same dictionary, so
 * adding or removing keys through it changes the owner directly. Values are added one at a time or
 * in ranges, and keys whose set has become empty are dropped by default on removal. Equality and
 * hashing compare keys and value sets regardless of order, using a comparer that combines both
 * sides' comparers.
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
    /// Combines two comparers so that two items match only when both comparers agree, which lets
    /// two dictionaries with different comparers be compared.
    /// </summary>
    class MultiEqualityComparer<T> : IEqualityComparer<T>
    {
        IEqualityComparer<T> LeftComparer { get; }

        IEqualityComparer<T> RightComparer { get; }

        bool ReferenceEqual { get; }

        public MultiEqualityComparer(IEqualityComparer<T> left, IEqualityComparer<T> right)
        {
            this.LeftComparer = left;
            this.RightComparer = right;
            // This is a reference check on the two comparer instances; when both sides share one
            // comparer, Equals calls it only once.
            this.ReferenceEqual = this.LeftComparer == this.RightComparer;
        }

        public bool Equals(T x, T y)
        {
            if (this.ReferenceEqual) return this.LeftComparer.Equals(x, y);

            // Each comparer is asked with the arguments swapped, so neither side's comparer alone
            // decides the match.
            return this.LeftComparer.Equals(x, y) && this.RightComparer.Equals(y, x);
        }

        public int GetHashCode(T obj)
        {
            // Both comparers' hashes feed the result, so two items get the same hash only when
            // each comparer gives them matching hashes.
            return (unchecked(2086775297 * -1521134295) + this.LeftComparer.GetHashCode(obj)) * -1521134295 + this.RightComparer.GetHashCode(obj);
        }
    }

    /// <summary>
    /// Represents a <see cref="Dictionary{TKey,TValue}"/>-like that maps a one key to many values.
    /// </summary>
    /// <typeparam name="TKey">The key type.</typeparam>
    /// <typeparam name="TValue">The value type.</typeparam>
    /// <remarks>This <see cref="OneToManyDictionary{TKey,TValue}"/> only allows for a single unique key, but multiple values for that unique key are permitted.</remarks>
    [DebuggerTypeProxy(typeof(OneToManyDictionaryDebugView<,>))]
    [DebuggerDisplay("Count = {Count}")]
    public class OneToManyDictionary<TKey, TValue> : IOneToManyDictionary<TKey, TValue>, IAsReadOnly<IOneToManyReadOnlyDictionary<TKey, TValue>>, IValueEquatable<IOneToManyDictionary<TKey, TValue>>, IValueHashable, IValueEquatable<IOneToManyReadOnlyDictionary<TKey, TValue>>, IShallowCopyable<IOneToManyDictionary<TKey, TValue>>
    {
        /// <summary>
        /// Each key owns one set of values, built with ValueComparer; the Keys view holds this same
        /// dictionary instance.
        /// </summary>
        private Dictionary<TKey, EquatableSet<TValue>> data;

        /// <summary>
        /// Read from the inner dictionary, so it reflects the comparer chosen or defaulted in the
        /// constructor.
        /// </summary>
        public IEqualityComparer<TKey> KeyComparer => this.data.Comparer;

        public IEqualityComparer<TValue> ValueComparer { get; }

        /// <summary>
        /// Null comparers fall back to the shared value-equality comparer for that type.
        /// </summary>
        public OneToManyDictionary(IEqualityComparer<TKey> keyComparer = null, IEqualityComparer<TValue> valueComparer = null)
        {
            this.data = new Dictionary<TKey, EquatableSet<TValue>>(keyComparer ?? ValueEquatableEqualityComparer<TKey>.Instance);
            this.ValueComparer = valueComparer ?? ValueEquatableEqualityComparer<TValue>.Instance;
            this.Keys = new OneToManyModifiableKeyCollection(this.data, this.ValueComparer);
        }

        public OneToManyDictionary(IEnumerable<KeyMultiValuePair<TKey, TValue>> values, IEqualityComparer<TKey> keyComparer = null, IEqualityComparer<TValue> valueComparer = null)
        {
            values.ThrowOnNullArgument(nameof(values));

            this.data = new Dictionary<TKey, EquatableSet<TValue>>(keyComparer ?? ValueEquatableEqualityComparer<TKey>.Instance);
            this.ValueComparer = valueComparer ?? ValueEquatableEqualityComparer<TValue>.Instance;
            this.Keys = new OneToManyModifiableKeyCollection(this.data, this.ValueComparer);

            foreach (var pair in values)
            {
                // addEmptyKey is true so that a source key with no values is still kept; for
                // example, a pair ("a", []) yields key "a" with an empty set.
                this.AddRange(pair.Key, pair.Values, addEmptyKey: true);
            }
        }

        public OneToManyDictionary(IEnumerable<KeyValuePair<TKey, TValue>> values, IEqualityComparer<TKey> keyComparer = null, IEqualityComparer<TValue> valueComparer = null)
        {
            values.ThrowOnNullArgument(nameof(values));

            this.data = new Dictionary<TKey, EquatableSet<TValue>>(keyComparer ?? ValueEquatableEqualityComparer<TKey>.Instance);
            this.ValueComparer = valueComparer ?? ValueEquatableEqualityComparer<TValue>.Instance;
            this.Keys = new OneToManyModifiableKeyCollection(this.data, this.ValueComparer);

            foreach (var pair in values)
            {
                this.Add(pair.Key, pair.Value);
            }
        }

        /// <summary>
        /// Reuses the source's key and value comparers so the copy groups keys and values the same
        /// way the source does.
        /// </summary>
        public OneToManyDictionary(IOneToManyDictionary<TKey, TValue> sourceDictionary)
            : this(sourceDictionary, sourceDictionary.KeyComparer, sourceDictionary.ValueComparer)
        {
        }

        /// <summary>
        /// Passes null comparers, so both the key and value comparers fall back to their defaults.
        /// </summary>
        public OneToManyDictionary(params (TKey key, TValue value)[] values)
            : this(null, null, values)
        {
        }

        public OneToManyDictionary(IEqualityComparer<TKey> keyComparer, IEqualityComparer<TValue> valueComparer, params (TKey key, TValue value)[] values)
           : this(keyComparer, valueComparer)
        {
            values.ThrowOnNullArgument(nameof(values));

            foreach (var pair in values)
            {
                this.Add(pair.key, pair.value);
            }
        }

        /// <summary>
        /// The body is an iterator, so a missing key raises KeyNotFoundException only when
        /// enumeration starts, not at the index call. Values are yielded one by one, so callers
        /// never get the stored set itself.
        /// </summary>
        public IEnumerable<TValue> this[TKey key]
        {
            get
            {
                foreach (var value in this.data[key])
                {
                    yield return value;
                }
            }
        }

        /// <summary>
        /// This is a live view of the key set: Remove and Clear drop keys along with all their
        /// values, and Add inserts a key with an empty set.
        /// </summary>
        public ModifiableKeyCollection<TKey> Keys { get; }

        /// <summary>
        /// Counts keys, not values: {"a": [1, 2], "b": []} has a Count of 2.
        /// </summary>
        public int Count => this.data.Count;

        /// <summary>
        /// Returns false when the value is already in that key's set. The first value for a new key
        /// creates a set that uses ValueComparer.
        /// </summary>
        public bool Add(TKey key, TValue value)
        {
            if (this.data.TryGetValue(key, out var set)) return set.Add(value);
            this.data[key] = new EquatableSet<TValue>(this.ValueComparer) { value };
            return true;
        }

        /// <summary>
        /// Returns true if anything changed. For an existing key, it is true when at least one
        /// value was newly added. For a new key with no values, nothing is stored and false is
        /// returned unless addEmptyKey is set.
        /// </summary>
        public bool AddRange(TKey key, IEnumerable<TValue> values, bool addEmptyKey = false)
        {
            values.ThrowOnNullArgument(nameof(values));

            var changed = false;
            if (this.data.TryGetValue(key, out var current))
            {
                foreach (var val in values)
                {
                    changed |= current.Add(val);
                }
            }
            else
            {
                var newSet = new EquatableSet<TValue>(values, this.ValueComparer);
                if (newSet.Count > 0 || addEmptyKey)
                {
                    this.data[key] = newSet;
                    changed = true;
                }
            }

            return changed;
        }

        /// <summary>
        /// Goes through Add for each pair, so a new key always gets a non-empty set and duplicate
        /// pairs do not count as changes.
        /// </summary>
        public bool AddRange(params (TKey Key, TValue Value)[] pairs)
        {
            pairs.ThrowOnNullArgument(nameof(pairs));

            var changed = false;
            foreach (var pair in pairs)
            {
                changed |= this.Add(pair.Key, pair.Value);
            }

            return changed;
        }

        public bool AddRange(IEnumerable<KeyValuePair<TKey, TValue>> entries)
        {
            entries.ThrowOnNullArgument(nameof(entries));

            var changed = false;
            foreach (var pair in entries)
            {
                changed |= this.Add(pair.Key, pair.Value);
            }

            return changed;
        }

        public OneToManyDictionary<TKey, TValue> Copy() => new OneToManyDictionary<TKey, TValue>(this);

        public void Clear() => this.data.Clear();

        public bool Contains(TKey key, TValue value) => this.data.TryGetValue(key, out var set) && set.Contains(value);

        /// <summary>
        /// When removeEmptyKey is set, a key whose set ends up empty is dropped. This also happens
        /// when the value was not present but the set was already empty, for example after
        /// Keys.Add; the key is removed while false is returned.
        /// </summary>
        public bool Remove(TKey key, TValue value, bool removeEmptyKey = true)
        {
            if (this.data.TryGetValue(key, out var values))
            {
                var success = values.Remove(value);
                if (removeEmptyKey && values.Count == 0)
                {
                    this.data.Remove(key);
                }

                return success;
            }

            return false;
        }

        /// <summary>
        /// Returns whether the provided key exists in the dictionary and the key's corresponding set.
        /// </summary>
        /// <param name="key">The key to search with.</param>
        /// <param name="values">If found, the values stored with the provided key instance.</param>
        /// <returns>whether the provided key exists in the dictionary</returns>
        public bool TryGetValues(TKey key, out EquatableSet<TValue> values)
        {
            // Dictionary.TryGetValue leaves set null for a missing key, which is how the null
            // branch detects absence.
            var success = this.data.TryGetValue(key, out var set);
            if (set == null)
            {
                values = null;
                return success;
            }

            // The caller receives a new set built from the stored values rather than the stored
            // set itself.
            values = new EquatableSet<TValue>(set, this.ValueComparer);
            return success;
        }

        bool IOneToManyDictionary<TKey, TValue>.TryGetValues(TKey key, out IEquatableSet<TValue> value)
        {
            var success = this.TryGetValues(key, out var set);
            value = set;
            return success;
        }

        IEnumerator IEnumerable.GetEnumerator() => this.GetEnumerator();

        /// <summary>
        /// First checks that both key sets match: the union under the combined comparer must have
        /// exactly as many keys as each side. For example, {a, b} against {a, c} gives a union of
        /// 3, not 2, so the result is false. Then each key's values are compared as sets, ignoring
        /// order.
        /// </summary>
        public bool ValueEquals(IOneToManyDictionary<TKey, TValue> other)
        {
            if (other == null)
            {
                return false;
            }

            var keyComparer = new MultiEqualityComparer<TKey>(this.KeyComparer, other.KeyComparer);
            var valueComparer = new MultiEqualityComparer<TValue>(this.ValueComparer, other.ValueComparer);

            var totalKeys = this.Keys.Union(other.Keys, keyComparer).Count();
            if (this.Keys.Count != totalKeys || other.Keys.Count != totalKeys)
            {
                return false;
            }

            // Reused for every key and cleared each pass. It uses the combined value comparer so
            // that both sides' rules apply.
            var thisSubValues = new HashSet<TValue>(valueComparer);

            foreach (var key in this.Keys)
            {
                thisSubValues.Clear();
                thisSubValues.AddRange(this[key]);

                // Looks up other's values with this side's key. The key check above guarantees a
                // match under both comparers.
                if (!thisSubValues.SetEquals(other[key]))
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Follows the same steps as the overload above, for a read-only other.
        /// </summary>
        public bool ValueEquals(IOneToManyReadOnlyDictionary<TKey, TValue> other)
        {
            if (other == null)
            {
                return false;
            }

            var keyComparer = new MultiEqualityComparer<TKey>(this.KeyComparer, other.KeyComparer);
            var valueComparer = new MultiEqualityComparer<TValue>(this.ValueComparer, other.ValueComparer);

            var totalKeys = this.Keys.Union(other.Keys, keyComparer).Count();
            if (this.Keys.Count != totalKeys || other.Keys.Count != totalKeys)
            {
                return false;
            }

            var thisSubValues = new HashSet<TValue>(valueComparer);

            foreach (var key in this.Keys)
            {
                thisSubValues.Clear();
                thisSubValues.AddRange(this[key]);

                if (!thisSubValues.SetEquals(other[key]))
                {
                    return false;
                }
            }

            return true;
        }

        public OneToManyDictionary<TKey, TValue> Subset(params TKey[] keys)
        {
            keys.ThrowOnNullArgument(nameof(keys));

            // Built with this dictionary's KeyComparer, so the keys passed in match stored keys
            // the same way lookups do. Keys that are not present are ignored.
            var keysHash = new HashSet<TKey>(keys, this.KeyComparer);

            return this.Subset(k => keysHash.Contains(k));
        }

        public OneToManyDictionary<TKey, TValue> Subset(Func<TKey, bool> predicate)
        {
            predicate.ThrowOnNullArgument(nameof(predicate));

            // The result keeps both comparers. Because AddRange is called without addEmptyKey,
            // keys with empty sets are left out of the subset.
            var result = new OneToManyDictionary<TKey, TValue>(this.KeyComparer, this.ValueComparer);

            foreach (var key in this.Keys)
            {
                if (predicate(key))
                {
                    result.AddRange(key, this[key]);
                }
            }

            return result;
        }

        IOneToManyDictionary<TKey, TValue> IOneToManyDictionary<TKey, TValue>.Subset(params TKey[] keys) => this.Subset(keys);

        IOneToManyDictionary<TKey, TValue> IOneToManyDictionary<TKey, TValue>.Subset(Func<TKey, bool> predicate) => this.Subset(predicate);

        /// <summary>
        /// Combining with XOR makes the result independent of key order, so equal dictionaries
        /// built in different orders hash alike. Each key's hash and its value hash are mixed in
        /// separately.
        /// </summary>
        public int GetValueHashCode()
        {
            var hash = 779598110;

            //xor all, should be order independent
            foreach (var key in this.Keys)
            {
                hash ^= -1521134295 * this.KeyComparer.GetHashCode(key);
                hash ^= -1521134295 * EnumerableExtensions.GetEnumerableHashCode(this[key], this.ValueComparer);
            }

            return hash;
        }

        /// <summary>
        /// Yields one pair per key, wrapping the key with its stored set, in the inner dictionary's
        /// order.
        /// </summary>
        public IEnumerator<KeyMultiValuePair<TKey, TValue>> GetEnumerator()
        {
            foreach (var val in this.data)
            {
                yield return new KeyMultiValuePair<TKey, TValue>(val.Key, val.Value);
            }
        }

        /// <summary>
        /// Returns a wrapper around this instance rather than a snapshot.
        /// </summary>
        public IOneToManyReadOnlyDictionary<TKey, TValue> AsReadOnly() => new OneToManyReadOnlyDictionaryWrapper<TKey, TValue>(this);

        IOneToManyDictionary<TKey, TValue> IShallowCopyable<IOneToManyDictionary<TKey, TValue>>.Copy() => this.Copy();

        /// <summary>
        /// Exposes the owner's dictionary as a key collection, so it must be built with the same
        /// dictionary and value comparer as the owner.
        /// </summary>
        private class OneToManyModifiableKeyCollection : ModifiableKeyCollection<TKey>
        {
            private Dictionary<TKey, EquatableSet<TValue>> Source { get; }

            public override int Count => this.Source.Count;

            public override IEqualityComparer<TKey> KeyComparer => this.Source.Comparer;

            public IEqualityComparer<TValue> ValueComparer { get; }

            public OneToManyModifiableKeyCollection(Dictionary<TKey, EquatableSet<TValue>> source, IEqualityComparer<TValue> valueComparer)
            {
                this.Source = source;
                this.ValueComparer = valueComparer;
            }

            public override bool Remove(TKey key) => this.Source.Remove(key);

            public override void Clear() => this.Source.Clear();

            public override bool Contains(TKey key) => this.Source.ContainsKey(key);

            public override IEnumerator<TKey> GetEnumerator() => this.Source.Keys.GetEnumerator();

            /// <summary>
            /// A new key gets an empty set built with the owner's value comparer, so later Add
            /// calls for that key keep the same value rules.
            /// </summary>
            public override bool Add(TKey key)
            {
                if (this.Source.ContainsKey(key))
                {
                    return false;
                }

                this.Source.Add(key, new EquatableSet<TValue>(this.ValueComparer));
                return true;
            }
        }
    }

    /// <summary>
    /// Gives the debugger an items view of the dictionary.
    /// </summary>
    internal sealed class OneToManyDictionaryDebugView<TKey, TValue>
    {
        private readonly OneToManyDictionary<TKey, TValue> dict;

        public OneToManyDictionaryDebugView(OneToManyDictionary<TKey, TValue> dictionary)
        {
            this.dict = dictionary.ThrowOnNullArgument(nameof(dictionary));
        }

        /// <summary>
        /// RootHidden shows the key and value pairs directly under the dictionary node, without an
        /// Items level in between.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.RootHidden)]
        public KeyMultiValuePair<TKey, TValue>[] Items => this.dict.ToArray();
    }
}
