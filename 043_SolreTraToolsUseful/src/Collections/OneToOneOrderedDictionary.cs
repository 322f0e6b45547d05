using SolreTra.Tools.Useful.Common;
using SolreTra.Tools.Useful.Exceptions;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Useful.Extensions.Exceptions;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
namespace SolreTra.Tools.Useful.Collections
{
    /// <summary>
    /// Provides a dictionary collection which maps keys to values.  Each key has a unique value and each value has a unique key.  The keys themselves also have an order.
    /// </summary>
    /// <typeparam name="TKey">The type of the keys contained by this dictionary.</typeparam>
    /// <typeparam name="TValue">The type of the values contained by this dictionary.</typeparam>
    [DebuggerDisplay("Count = {Count}")]
    [DebuggerTypeProxy(typeof(OneToOneOrderedDictionaryDebugView<,>))]
    public class OneToOneOrderedDictionary<TKey, TValue> : IOneToOneOrderedDictionary<TKey, TValue>,
        IAsReadOnly<IOneToOneOrderedReadOnlyDictionary<TKey, TValue>>,
        IValueEquatable<IOneToOneOrderedDictionary<TKey, TValue>>,
        IValueEquatable<IOneToOneOrderedReadOnlyDictionary<TKey, TValue>>,
        IShallowCopyable<IOneToOneOrderedDictionary<TKey, TValue>>
    {
        /// <summary>
        /// Holds the key-to-value map; every key here must also appear exactly once in
        /// indexToKeyMapping, and every mutation below keeps the two in step.
        /// </summary>
        private Dictionary<TKey, TValue> data;
        /// <summary>
        /// Holds the key order; position i is the key at index i, and the list compares keys with
        /// the same comparer as data.
        /// </summary>
        private EquatableList<TKey> indexToKeyMapping;

        /// <summary>
        /// Gets the key comparer being used to compare keys for equality or to get hashcodes.
        /// </summary>
        public IEqualityComparer<TKey> KeyComparer { get; }


        /// <summary>
        /// Gets the value comparer being used to compare values for equality or to get hashcodes.
        /// </summary>
        public IEqualityComparer<TValue> ValueComparer { get; }

        /// <summary>
        /// Initializes a new instance of the <see cref="OneToOneOrderedDictionary{TKey, TValue}"/> class.
        /// </summary>
        /// <param name="keyComparer">The key comparer to use.</param>
        /// <param name="valueComparer">The value comparer to use.</param>
        public OneToOneOrderedDictionary(IEqualityComparer<TKey> keyComparer = null, IEqualityComparer<TValue> valueComparer = null)
        {
            // A null comparer falls back to the value-equatable comparer, so keys and values are
            // compared by content rather than by reference by default.
            this.KeyComparer = keyComparer ?? ValueEquatableEqualityComparer<TKey>.Instance;
            this.ValueComparer = valueComparer ?? ValueEquatableEqualityComparer<TValue>.Instance;
            // Both structures share one key comparer, so a key that data treats as present is also
            // found by the order list.
            data = new Dictionary<TKey, TValue>(this.KeyComparer);
            indexToKeyMapping = new EquatableList<TKey>(this.KeyComparer);
            // Items resolves each index through the order list and then looks up the value, so it
            // always reflects current order and contents without holding its own copy.
            Items = new IndexableEnumerableWrapper<OneToOneOrderedDictionary<TKey, TValue>, KeyValuePair<TKey, TValue>>(this, (dictionary, index) => new KeyValuePair<TKey, TValue>(indexToKeyMapping[index], dictionary[indexToKeyMapping[index]]), (dictionary) => dictionary.Count);
            // Keys wraps the live structures rather than a snapshot, so removing or reordering
            // through Keys changes this dictionary.
            Keys = new OneToOneOrderedRemovableOrderedKeyCollection(data, indexToKeyMapping);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="OneToOneOrderedDictionary{TKey, TValue}"/> class from a given existing <see cref="IOneToOneOrderedDictionary{TKey, TValue}"/>.
        /// </summary>
        /// <param name="source">The source <see cref="IOneToOneOrderedDictionary{TKey, TValue}"/> to initialize the new instance from.</param>
        public OneToOneOrderedDictionary(IOneToOneOrderedDictionary<TKey, TValue> source) : this(source, source.KeyComparer, source.ValueComparer)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="OneToOneOrderedDictionary{TKey, TValue}"/> class.
        /// </summary>
        public OneToOneOrderedDictionary() : this(Enumerable.Empty<KeyValuePair<TKey, TValue>>())
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="OneToOneOrderedDictionary{TKey, TValue}"/> class.
        /// </summary>
        /// <param name="values">An enumerable of initial values to populate the collection with.</param>
        /// <param name="keyComparer">The key comparer to use.</param>
        /// <param name="valueComparer">The value comparer to use.</param>
        public OneToOneOrderedDictionary(IEnumerable<KeyValuePair<TKey, TValue>> values, IEqualityComparer<TKey> keyComparer = null, IEqualityComparer<TValue> valueComparer = null) : this(keyComparer, valueComparer)
        {
            // Each pair goes through Add, so a repeated key throws part way, after the earlier
            // pairs are already added.
            values.ThrowOnNullArgument(nameof(values));
            foreach (var value in values)
            {
                Add(value.Key, value.Value);
            }
        }
        /// <summary>
        /// Initializes a new instance of the <see cref="OneToOneOrderedDictionary{TKey, TValue}"/> class.
        /// </summary>
        /// <param name="values">An enumerable of initial values to populate the collection with.</param>
        public OneToOneOrderedDictionary(params (TKey key, TValue value)[] values) : this(null, null, values)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="OneToOneOrderedDictionary{TKey, TValue}"/> class.
        /// </summary>
        /// <param name="values">An enumerable of initial values to populate the collection with.</param>
        /// <param name="keyComparer">The key comparer to use.</param>
        /// <param name="valueComparer">The value comparer to use.</param>
        public OneToOneOrderedDictionary(IEqualityComparer<TKey> keyComparer, IEqualityComparer<TValue> valueComparer, params (TKey key, TValue value)[] values) : this(keyComparer, valueComparer)
        {
            // Same as the enumerable constructor: a repeated key throws after the earlier tuples
            // are already in.
            values.ThrowOnNullArgument(nameof(values));
            foreach (var value in values)
            {
                Add(value.key, value.value);
            }
        }

        /// <summary>
        /// Gets the ordered collection of keys in this dictionary.
        /// </summary>
        public RemovableOrderedKeyCollection<TKey> Keys { get; }

        /// <summary>
        /// Gets the number of keys/value pairs in the dictionary.
        /// </summary>
        public int Count => data.Count;

        /// <summary>
        /// Gets the collection of items as a key value pair.
        /// </summary>
        public IIndexableEnumerable<KeyValuePair<TKey, TValue>> Items { get; }

        /// <summary>
        /// Sets or gets the value with the associated key.
        /// </summary>
        /// <param name="key">The key to get or set the value for.</param>
        /// <returns>The value associated with the specified <paramref name="key"/>.</returns>
        public TValue this[TKey key] { get => data[key]; set { if (data.ContainsKey(key)) { data[key] = value; } else { Add(key, value); } } }

        /// <summary>
        /// Adds a new key value pair to the end of the collection.
        /// </summary>
        /// <param name="key">The key to add.</param>
        /// <param name="value">The value to add.</param>
        public void Add(TKey key, TValue value)
        {
            // data.Add runs first and throws on a duplicate key before the order list is touched,
            // so a failed add leaves both structures consistent.
            data.Add(key, value);
            indexToKeyMapping.Add(key);
        }

        /// <summary>
        /// Adds a range of new key value pairs to the end of the collection.  This operation is atomic.
        /// </summary>
        /// <param name="enumerable">The source of new pairs to add.</param>
        public void AddRange(IEnumerable<KeyValuePair<TKey, TValue>> enumerable)
        {
            // The checks run over the whole input before any pair is added, so a rejected call
            // changes nothing; the input is enumerated three times and must yield the same pairs
            // each time.
            enumerable.ThrowOnNullArgument(nameof(enumerable));
            // Rejects pairs whose key is already in the dictionary.
            enumerable.Where(p => Keys.Contains(p.Key)).Any().ThrowOnTrue(() => new ArgumentException("An item with the same key has already been added."));
            // Detects keys repeated within the input itself, using the dictionary's key comparer
            // so the notion of a duplicate matches data.
            HashSet<TKey> set = new HashSet<TKey>(KeyComparer);
            foreach (var value in enumerable)
            {
                if (!set.Add(value.Key))
                {
                    throw new ArgumentException("The given key/value pairs has repeated keys.", nameof(enumerable));
                }
            }
            // Reached only after both checks pass, so neither add here can throw on a duplicate
            // key.
            foreach (var value in enumerable)
            {
                data.Add(value.Key, value.Value);
                indexToKeyMapping.Add(value.Key);
            }
        }
        /// <summary>
        /// Adds a range of new key value pairs to the end of the collection.  This operation is atomic.
        /// </summary>
        /// <param name="pairs">The source of new pairs to add.</param>
        public void AddRange(params (TKey, TValue)[] pairs)
        {
            pairs.ThrowOnNullArgument(nameof(pairs));
            // Same two-phase check as the enumerable overload: existing keys first, then repeats
            // within the array, then the adds.
            pairs.Where(p => Keys.Contains(p.Item1)).Any().ThrowOnTrue(() => new ArgumentException("An item with the same key has already been added."));
            HashSet<TKey> set = new HashSet<TKey>(KeyComparer);
            foreach (var value in pairs)
            {
                if (!set.Add(value.Item1))
                {
                    throw new ArgumentException("The given key/value pairs has repeated keys.", nameof(pairs));
                }
            }
            foreach (var value in pairs)
            {
                data.Add(value.Item1, value.Item2);
                indexToKeyMapping.Add(value.Item1);
            }
        }

        /// <summary>
        /// Inserts a new key value pair at a specified index in the collection.
        /// </summary>
        /// <param name="index">The index to insert the new key value pair.</param>
        /// <param name="key">The key to insert.</param>
        /// <param name="value">The value to insert.</param>
        public void Insert(int index, TKey key, TValue value)
        {
            // data.Add throws on a duplicate key before the insert; an out-of-range index,
            // however, fails only after the key is already in data.
            data.Add(key, value);
            indexToKeyMapping.Insert(index, key);
        }
        /// <summary>
        /// Removes all keys and values from the dictionary.
        /// </summary>
        public void Clear()
        {
            // Clears both structures so Count and the order list stay in agreement.
            indexToKeyMapping.Clear();
            data.Clear();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        /// <summary>
        /// Returns an enumerator that iterates through the collection of key value pairs.
        /// </summary>
        /// <returns>An <see cref="IEnumerator{T}"/> enumerator of ordered key value pairs.</returns>
        public IEnumerator<KeyValuePair<TKey, TValue>> GetEnumerator()
        {
            // Yields in key order; changing the dictionary while enumerating makes the list
            // enumerator throw on the next step.
            foreach (var key in indexToKeyMapping)
            {
                yield return new KeyValuePair<TKey, TValue>(key, data[key]);
            }
        }

        /// <summary>
        /// Gets a new <see cref="OneToOneOrderedDictionary{TKey, TValue}"/> that contains a subset of the current <see cref="OneToOneOrderedDictionary{TKey, TValue}"/>.
        /// </summary>
        /// <param name="keyOrder">Specifies whether the subset should be in the order of the keys in the requested keys or in the order of the keys in the original dictionary.</param>
        /// <param name="keys">The keys to include in the subset.</param>
        public OneToOneOrderedDictionary<TKey, TValue> Subset(SubsetKeyOrder keyOrder, params TKey[] keys)
        {
            keys.ThrowOnNullArgument(nameof(keys));
            // RequestedOrder follows the order of the keys argument; missing keys are skipped, and
            // a key given twice is kept once, at its first position.
            if (keyOrder == SubsetKeyOrder.RequestedOrder)
            {
                OneToOneOrderedDictionary<TKey, TValue> subset = new OneToOneOrderedDictionary<TKey, TValue>(this.KeyComparer, this.ValueComparer);
                foreach (var key in keys)
                {
                    if (TryGetValue(key, out TValue value))
                    {
                        // The indexer adds a new key and overwrites an existing one, so a repeated
                        // requested key does not throw here.
                        subset[key] = value;
                    }
                }
                return subset;
            }
            else if (keyOrder == SubsetKeyOrder.SourceCollectionOrder)
            {
                // OriginalOrder walks this dictionary and keeps matching keys, so the result keeps
                // this dictionary's order; duplicates in keys are ignored.
                OneToOneOrderedDictionary<TKey, TValue> result = new OneToOneOrderedDictionary<TKey, TValue>(this.KeyComparer, this.ValueComparer);
                HashSet<TKey> keySet = new HashSet<TKey>(keys, this.KeyComparer);
                foreach (var pair in this)
                {
                    if (keySet.Contains(pair.Key))
                    {
                        result.Add(pair.Key, pair.Value);
                    }
                }
                return result;
            }
            // Reached only for an enum value that is neither defined order.
            throw new ArgumentException("Unexpected value for parameter keyOrder.", nameof(keyOrder));
        }

        /// <summary>
        /// Gets a new <see cref="OneToOneOrderedDictionary{TKey, TValue}"/> that contains a subset of the current <see cref="OneToOneOrderedDictionary{TKey, TValue}"/>, which is in the same order as the original collection.
        /// </summary>
        /// <param name="predicate">The predicate to use for each element in the collection.</param>
        public OneToOneOrderedDictionary<TKey, TValue> Subset(Func<TKey, int, bool> predicate)
        {
            predicate.ThrowOnNullArgument(nameof(predicate));
            var result = new OneToOneOrderedDictionary<TKey, TValue>(this.KeyComparer, this.ValueComparer);
            // The predicate receives each key with its current index; e.g. (k, i) => i % 2 == 0
            // keeps indexes 0, 2, 4 and so on.
            for (int i = 0; i < Count; i++)
            {
                var item = Items[i];
                if (predicate(item.Key, i))
                {
                    result.Add(item.Key, item.Value);
                }
            }
            return result;
        }

        IOneToOneOrderedDictionary<TKey, TValue> IOneToOneOrderedDictionary<TKey, TValue>.Subset(SubsetKeyOrder keyOrder, params TKey[] keys)
        {
            return Subset(keyOrder, keys);
        }


        IOneToOneOrderedDictionary<TKey, TValue> IOneToOneOrderedDictionary<TKey, TValue>.Subset(Func<TKey, int, bool> predicate)
        {
            return Subset(predicate);
        }

        /// <summary>
        /// Gets the value associated with a given key.
        /// </summary>
        /// <param name="key">The key whose value to get.</param>
        /// <param name="value">When this method returns, the value associated with the specified key, if the key is found; otherwise, the default value for the type of the value parameter. This parameter is passed uninitialized.</param>
        public bool TryGetValue(TKey key, out TValue value)
        {
            return data.TryGetValue(key, out value);
        }

        /// <summary>
        /// Indicates whether the current <see cref="OneToOneOrderedDictionary{TKey, TValue}"/> has equal values to the parameter <see cref="IOneToOneOrderedDictionary{TKey, TValue}"/>.
        /// </summary>
        /// <param name="other">The <see cref="IOneToOneOrderedDictionary{TKey, TValue}"/> to compare.</param>
        public bool ValueEquals(IOneToOneOrderedDictionary<TKey, TValue> other)
        {
            if (other == null)
            {
                return false;
            }
            // Equality is order-sensitive: the same pairs in a different key order compare
            // unequal.
            if (Count != other.Count)
            {
                return false;
            }
            // Each pair of items is compared with both dictionaries' comparers combined, so the
            // result does not depend on which side's comparer is used.
            var keyComparer = new MultiEqualityComparer<TKey>(KeyComparer, other.KeyComparer);
            var valueComparer = new MultiEqualityComparer<TValue>(ValueComparer, other.ValueComparer);

            for (int i = 0; i < Count; i++)
            {
                // Keys are matched by position, not by lookup, since order is part of the value.
                var thisKey = Keys[i];
                var otherKey = other.Keys[i];
                if (!keyComparer.Equals(thisKey, otherKey))
                {
                    return false;
                }
                // Each value is fetched through its own dictionary's key, so both lookups use
                // their own comparer.
                if (!valueComparer.Equals(this[thisKey], other[otherKey]))
                {
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Indicates whether the current <see cref="OneToOneOrderedDictionary{TKey, TValue}"/> has equal values to the parameter <see cref="IOneToOneOrderedReadOnlyDictionary{TKey, TValue}"/>.
        /// </summary>
        /// <param name="other">The <see cref="IOneToOneOrderedReadOnlyDictionary{TKey, TValue}"/> to compare.</param>
        public bool ValueEquals(IOneToOneOrderedReadOnlyDictionary<TKey, TValue> other)
        {
            if (other == null)
            {
                return false;
            }
            // Same positional comparison as the mutable overload, applied to a read-only
            // dictionary.
            if (Count != other.Count)
            {
                return false;
            }
            var keyComparer = new MultiEqualityComparer<TKey>(KeyComparer, other.KeyComparer);
            var valueComparer = new MultiEqualityComparer<TValue>(ValueComparer, other.ValueComparer);

            for (int i = 0; i < Count; i++)
            {
                var thisKey = Keys[i];
                var otherKey = other.Keys[i];
                if (!keyComparer.Equals(thisKey, otherKey))
                {
                    return false;
                }
                if (!valueComparer.Equals(this[thisKey], other[otherKey]))
                {
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Gets a hash value representing the dictionary.
        /// </summary>
        public int GetValueHashCode()
        {
            // Folds keys and values in order, so reordering the same pairs changes the hash,
            // matching the order-sensitive ValueEquals; int overflow just wraps here by default.
            var hash = -2053671302;
            foreach (var item in this)
            {
                // Uses only this dictionary's comparers, so two dictionaries with different
                // comparers may be ValueEquals yet hash differently.
                hash = (hash * -1521134295) + KeyComparer.GetHashCode(item.Key);
                hash = (hash * -1521134295) + ValueComparer.GetHashCode(item.Value);
            }
            return hash;
        }

        /// <summary>
        /// Indicates whether the dictionary contains a key that has a given value.
        /// </summary>
        /// <param name="key">The key to test.</param>
        /// <param name="value">The value to test.</param>
        /// <returns><see langword="true"/> if the contains the key and it has the pairs value; otherwise <see langword="false"/>.</returns>
        public bool Contains(TKey key, TValue value)
        {
            // The key must exist and its stored value must match under ValueComparer.
            return TryGetValue(key, out var itemValue) && ValueComparer.Equals(value, itemValue);
        }

        /// <summary>
        /// Creates a shallow copy of this <see cref="OneToOneOrderedDictionary{TKey, TValue}"/>.
        /// </summary>
        public OneToOneOrderedDictionary<TKey, TValue> Copy()
        {
            // Copies the pairs and the comparers; the keys and values themselves are shared, not
            // cloned.
            return new OneToOneOrderedDictionary<TKey, TValue>(this);
        }

        IOneToOneOrderedDictionary<TKey, TValue> IShallowCopyable<IOneToOneOrderedDictionary<TKey, TValue>>.Copy()
        {
            return Copy();
        }

        /// <summary>
        /// Gets a <see cref="IOneToOneOrderedReadOnlyDictionary{TKey, TValue}"/> wrapper around the current <see cref="OneToOneOrderedDictionary{TKey, TValue}"/>.
        /// </summary>
        /// <returns>A <see cref="IOneToOneOrderedReadOnlyDictionary{TKey, TValue}"/> wrapper.</returns>
        public IOneToOneOrderedReadOnlyDictionary<TKey, TValue> AsReadOnly()
        {
            // The wrapper refers to this instance, so later changes here show through it.
            return new OneToOneOrderedReadOnlyDictionaryWrapper<TKey, TValue>(this);
        }

        /// <summary>
        /// A live view over the dictionary's own storage; removals through it delete the key from
        /// both the map and the order list.
        /// </summary>
        private class OneToOneOrderedRemovableOrderedKeyCollection : RemovableOrderedKeyCollection<TKey>
        {
            private Dictionary<TKey, TValue> Source { get; }
            private EquatableList<TKey> SourceIndexToKeyMapping { get; }
            public OneToOneOrderedRemovableOrderedKeyCollection(Dictionary<TKey, TValue> source, EquatableList<TKey> sourceIndexToKeyMapping)
            {
                this.Source = source;
                this.SourceIndexToKeyMapping = sourceIndexToKeyMapping;
            }

            public override TKey this[int index] => SourceIndexToKeyMapping[index];

            public override int Count => SourceIndexToKeyMapping.Count;

            /// <summary>
            /// Reports data's comparer, which is the dictionary's KeyComparer.
            /// </summary>
            public override IEqualityComparer<TKey> KeyComparer => Source.Comparer;

            public override void Clear()
            {
                SourceIndexToKeyMapping.Clear();
                Source.Clear();
            }

            public override bool Contains(TKey key)
            {
                return Source.ContainsKey(key);
            }

            public override IEnumerator<TKey> GetEnumerator()
            {
                return SourceIndexToKeyMapping.GetEnumerator();
            }

            public override int IndexOf(TKey key)
            {
                // Lookup goes through the order list, so it uses the same key comparer as data.
                return SourceIndexToKeyMapping.IndexOf(key);
            }

            public override void MoveIndexToFirst(int index)
            {
                SourceIndexToKeyMapping.MoveIndexToFirst(index);
            }

            public override void MoveIndexToLast(int index)
            {
                SourceIndexToKeyMapping.MoveIndexToLast(index);
            }

            public override void MoveToFirst(TKey key)
            {
                SourceIndexToKeyMapping.MoveToFirst(key);
            }

            public override void MoveToLast(TKey key)
            {
                SourceIndexToKeyMapping.MoveToLast(key);
            }

            public override bool Remove(TKey key)
            {
                // Removing a key that is absent changes neither structure, and the result then
                // comes from the order list.
                Source.Remove(key);
                return SourceIndexToKeyMapping.Remove(key);
            }

            public override void RemoveAt(int index)
            {
                // Validated first, so an invalid index throws before either structure changes.
                Ensure.IndexInCollection(nameof(index), index, SourceIndexToKeyMapping, false);
                // The key is read before RemoveAt shifts the later items down.
                var key = SourceIndexToKeyMapping[index];
                SourceIndexToKeyMapping.RemoveAt(index);
                Source.Remove(key);
            }

            /// <summary>
            /// Only the order changes; the key-to-value map needs no update.
            /// </summary>
            public override void Reorder(int index, int destinationIndex)
            {
                ((IList<TKey>)SourceIndexToKeyMapping).Reorder(index, destinationIndex);
            }

            public override void Swap(int i, int j)
            {
                SourceIndexToKeyMapping.Swap(i, j);
            }

            public override void Reverse()
            {
                SourceIndexToKeyMapping.Reverse();
            }
        }
    }
}
