using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using static SolreTra.Tools.Useful.Extensions.Exceptions.ExceptionHandlingExtensions;
using static SolreTra.Tools.Useful.Extensions.EnumerableExtensions;
using static SolreTra.Tools.Useful.Extensions.IListExtensions;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Useful.Exceptions;
using SolreTra.Tools.Useful.Common;

namespace SolreTra.Tools.Useful.Collections
{
    /// <summary>
    /// Represents a dictionary of keys and indexable values, where keys are assumed to always be sorted.
    /// </summary>
    /// <typeparam name="TKey">The type of the keys in the collection.</typeparam>
    /// <typeparam name="TValue">The type of the values in the collection's lists.</typeparam>
    [DebuggerDisplay("Count = {Count}")]
    [DebuggerTypeProxy(typeof(OneToManyOrderedDictionaryDebugView<,>))]
    public class OneToManyOrderedDictionary<TKey, TValue> : IOneToManyOrderedDictionary<TKey, TValue>,
        IValueEquatable<IOneToManyOrderedDictionary<TKey, TValue>>, IValueHashable,
        IValueEquatable<IOneToManyOrderedReadOnlyDictionary<TKey, TValue>>, IEnumerable<KeyMultiValuePair<TKey, TValue>>,
        IAsReadOnly<IOneToManyOrderedReadOnlyDictionary<TKey, TValue>>, IShallowCopyable<IOneToManyOrderedDictionary<TKey, TValue>>
    {
        private OneToOneOrderedDictionary<TKey, EquatableList<TValue>> data;

        /// <summary>
        /// Gets the <see cref="IEqualityComparer{T}"/> object that determines key equality for instances of this type.
        /// </summary>
        public IEqualityComparer<TKey> KeyComparer { get; }
        /// <summary>
        /// Gets the <see cref="IEqualityComparer{T}"/> object that determines key equality for instances returned by
        /// the indexer of this instance.
        /// </summary>
        public IEqualityComparer<TValue> ValueComparer { get; }

        /// <summary>
        /// Creates a new one-to-many ordered dictionary object.
        /// </summary>
        /// <param name="keyComparer">The equality comparer for keys.</param>
        /// <param name="valueComparer">The equality comparer for values.</param>
        public OneToManyOrderedDictionary(IEqualityComparer<TKey> keyComparer = null, IEqualityComparer<TValue> valueComparer = null)
        {
            // With no comparer given, value-equatable comparison is the default for both keys and
            // values, so keys and values that implement value equality are compared by content.
            KeyComparer = keyComparer ?? ValueEquatableEqualityComparer<TKey>.Instance;
            ValueComparer = valueComparer ?? ValueEquatableEqualityComparer<TValue>.Instance;
            // The inner dictionary compares its lists element by element with ValueComparer, so it
            // sees two lists as equal when their contents match.
            data = new OneToOneOrderedDictionary<TKey, EquatableList<TValue>>(KeyComparer, new ListValueComparer(ValueComparer));

            // Keys and Items are views over data and this instance rather than snapshots, so they
            // always reflect the current contents.
            Keys = new OneToManyOrderedModifiableOrderedKeyCollection(data, ValueComparer);
            Items = new ItemsIndexableEnumerable(this);
        }
        /// <summary>
        /// Copy-constructs a new <see cref="OneToManyOrderedDictionary{TKey, TValue}"/> object from an existing
        /// <see cref="IOneToManyOrderedDictionary{TKey, TValue}"/> implementor.
        /// </summary>
        /// <param name="source">The source read-only collection to copy from.</param>
        /// <exception cref="ArgumentNullException"></exception>
        public OneToManyOrderedDictionary(IOneToManyOrderedDictionary<TKey, TValue> source) : this(source?.KeyComparer, source?.ValueComparer)
        {
            // The this(...) call runs first, passing null comparers when source is null, so a null
            // source reaches this check and throws instead of failing later.
            source.ThrowOnNullArgument(nameof(source));

            foreach (KeyMultiValuePair<TKey, TValue> pair in source)
            {
                // addEmptyKey is true, so keys with empty lists in the source are copied too.
                AddRange(pair.Key, pair.Values, true);
            }
        }
        /// <summary>
        /// Creates a new one-to-many ordered dictionary object and populates it from a sequence of <see cref="KeyValuePair{TKey, TValue}" />
        /// pairs.
        /// </summary>
        /// <param name="pairs">The sequence of key-value pairs to populate the dictionary with.</param>
        /// <param name="keyComparer">The equality comparer for keys.</param>
        /// <param name="valueComparer">The equality comparer for values.</param>
        /// <exception cref="ArgumentNullException"></exception>
        public OneToManyOrderedDictionary(IEnumerable<KeyValuePair<TKey, TValue>> pairs, IEqualityComparer<TKey> keyComparer = null, IEqualityComparer<TValue> valueComparer = null)
            : this(keyComparer, valueComparer)
        {
            pairs.ThrowOnNullArgument(nameof(pairs));

            foreach (KeyValuePair<TKey, TValue> pair in pairs)
            {
                Add(pair.Key, pair.Value);
            }
        }
        /// <summary>
        /// Creates a new one-to-many dictionary object and populates it from a sequence of <see cref="KeyMultiValuePair{TKey, TValue}" />
        /// pairs.
        /// </summary>
        /// <param name="pairs">The sequence of key-multivalue pairs to populate the dictionary with.</param>
        /// <param name="keyComparer">The equality comparer for keys.</param>
        /// <param name="valueComparer">The equality comparer for values.</param>
        /// <exception cref="ArgumentNullException"></exception>
        public OneToManyOrderedDictionary(IEnumerable<KeyMultiValuePair<TKey, TValue>> pairs, IEqualityComparer<TKey> keyComparer = null, IEqualityComparer<TValue> valueComparer = null)
            : this(keyComparer, valueComparer)
        {
            pairs.ThrowOnNullArgument(nameof(pairs));

            foreach (KeyMultiValuePair<TKey, TValue> pair in pairs)
            {
                AddRange(pair.Key, pair.Values, false);
            }
        }
        /// <summary>
        /// Creates a new one-to-many dictionary object and populates it from a sequence of value tuples.
        /// </summary>
        /// <param name="values">The sequence of key-value tuples to populate the dictionary with.</param>
        /// <exception cref="ArgumentNullException"></exception>
        public OneToManyOrderedDictionary(params (TKey, TValue)[] values) : this(null, null, values)
        {
        }
        /// <summary>
        /// Creates a new new one-to-many dictionary object and populates it from a sequence of value tuples.
        /// </summary>
        /// <param name="keyComparer">The equality comparer for keys.</param>
        /// <param name="valueComparer">The equality comparer for values.</param>
        /// <param name="values">The sequence of key-value tuples to populate the dictionary with.</param>
        /// <exception cref="ArgumentNullException"></exception>
        public OneToManyOrderedDictionary(IEqualityComparer<TKey> keyComparer, IEqualityComparer<TValue> valueComparer, params (TKey, TValue)[] values)
            : this(keyComparer, valueComparer)
        {
            values.ThrowOnNullArgument(nameof(values));

            foreach ((TKey, TValue) value in values)
            {
                Add(value.Item1, value.Item2);
            }
        }

        /// <summary>
        /// An object for enumerating the collection and/or indexing by integer.
        /// </summary>
        public IIndexableEnumerable<KeyMultiValuePair<TKey, TValue>> Items { get; }
        /// <summary>
        /// Gets the list of indexable values associated with a given key.
        /// </summary>
        /// <param name="key">The key to reference.</param>
        public IIndexableEnumerable<TValue> this[TKey key] => data[key].WrapWithIndexing();

        /// <summary>
        /// Gets the collection of keys in this dictionary.
        /// </summary>
        public ModifiableOrderedKeyCollection<TKey> Keys { get; }

        /// <summary>
        /// Gets the number of keys in this collection.
        /// </summary>
        public int Count => data.Keys.Count;

        /// <summary>
        /// Clears all keys and values from the dictionary.
        /// </summary>
        public void Clear()
            => data.Clear();

        /// <summary>
        /// Adds a new item to this dictionary.
        /// </summary>
        /// <param name="key">The key to add the value to.</param>
        /// <param name="value">The value to add to the key.</param>
        public void Add(TKey key, TValue value)
        {
            if (data.TryGetValue(key, out var values))
            {
                values.Add(value);
            }
            else
            {
                // A key is created together with its first value, so this path never leaves an
                // empty list behind.
                var newValue = new EquatableList<TValue>(ValueComparer) { value };
                // Assigning through the indexer adds a key not yet present; where it lands in the
                // key order is decided by the inner dictionary.
                data[key] = newValue;
            }
        }
        /// <summary>
        /// Adds multiple values to a given key.
        /// </summary>
        /// <param name="key">The key to add the values to.</param>
        /// <param name="values">The values to add to the key.</param>
        /// <param name="addEmptyKey">A value indicating whether to add a key with no values to the collection.</param>
        /// <exception cref="ArgumentNullException"></exception>
        public void AddRange(TKey key, IEnumerable<TValue> values, bool addEmptyKey = false)
        {
            values.ThrowOnNullArgument(nameof(values));
            // For an existing key the values are appended even when empty, and addEmptyKey is
            // ignored because the key already exists.
            if (data.TryGetValue(key, out var v))
            {
                v.AddRange(values);
            }
            else
            {
                var newValue = new EquatableList<TValue>(values, ValueComparer);
                // The non-short-circuit '|' evaluates both sides; both are plain values, so the
                // result matches '||'. An empty source adds no key unless addEmptyKey is true.
                if (newValue.Count > 0 | addEmptyKey)
                {
                    data[key] = newValue;
                }
            }
        }
        /// <summary>
        /// Adds a sequence of value pairs to the collection.
        /// </summary>
        /// <param name="pairs">The sequence of value pairs to add.</param>
        /// <exception cref="ArgumentNullException"></exception>
        public void AddRange(params (TKey, TValue)[] pairs)
        {
            pairs.ThrowOnNullArgument(nameof(pairs));

            foreach ((TKey, TValue) pair in pairs)
            {
                Add(pair.Item1, pair.Item2);
            }
        }
        /// <summary>
        /// Adds a sequence of value pairs to the collection.
        /// </summary>
        /// <param name="entries">The sequence of value pairs to add.</param>
        /// <exception cref="ArgumentNullException"></exception>
        public void AddRange(IEnumerable<KeyValuePair<TKey, TValue>> entries)
        {
            entries.ThrowOnNullArgument(nameof(entries));

            foreach (KeyValuePair<TKey, TValue> entry in entries)
            {
                Add(entry.Key, entry.Value);
            }
        }
        /// <summary>
        /// Removes an individual value from a specified key.
        /// </summary>
        /// <param name="key">The key to remove the value from.</param>
        /// <param name="value">The value to remove.</param>
        /// <param name="removeEmptyKey">A value indicating whether to remove the key if the value list is empty.</param>
        public bool Remove(TKey key, TValue value, bool removeEmptyKey = true)
        {
            if (data.TryGetValue(key, out var values))
            {
                bool toReturn = values.Remove(value);
                // The value's removal result is returned even when the key is then dropped.
                // Passing removeEmptyKey = false leaves a key with an empty list, which still
                // counts in Count.
                if (removeEmptyKey && values.Count == 0)
                {
                    // Removing through Keys drops the key and its list together from the inner
                    // dictionary.
                    Keys.Remove(key);
                }
                return toReturn;
            }
            else
                return false;
        }
        /// <summary>
        /// Removes an individual value from a specified key.
        /// </summary>
        /// <param name="key">The key to remove the value from.</param>
        /// <param name="index">The index of the key.</param>
        /// <param name="removeEmptyKey">A value indicating whether to remove the key if the value list is empty.</param>
        public void RemoveAt(TKey key, int index, bool removeEmptyKey = true)
        {
            if (data.TryGetValue(key, out var values))
            {
                values.RemoveAt(index);
                if (removeEmptyKey && values.Count == 0)
                {
                    Keys.Remove(key);
                }
            }
            else throw new KeyNotFoundException<TKey>(key);
        }
        /// <summary>
        /// Places a value at a specific point in a key's list.
        /// </summary>
        /// <param name="key">The key to add the value to.</param>
        /// <param name="index">The index to place the value at in the given key's list.</param>
        /// <param name="value">The value to place.</param>
        /// <exception cref="IndexOutOfRangeException"></exception>
        public void Insert(TKey key, int index, TValue value)
        {
            if (data.TryGetValue(key, out var values))
            {
                values.Insert(index, value);
            }
            else
            {
                // A key with no list is treated as an empty list, so 0 is the only valid position
                // for the first value.
                if (index != 0) throw new System.IndexOutOfRangeException("Parameter index must be zero to insert at a key with no elements.");
                data[key] = new EquatableList<TValue>(ValueComparer) { value };
            }
        }
        /// <summary>
        /// Places values at a specific point in a key's list.
        /// </summary>
        /// <param name="key">The key to add the value to.</param>
        /// <param name="index">The index to place the values at in the given key's list.</param>
        /// <param name="values">The values to place.</param>
        /// <param name="addEmptyKey">A value indicating whether to add a key with no values to the collection.</param>
        /// <exception cref="ArgumentNullException"></exception>
        public void InsertRange(TKey key, int index, IEnumerable<TValue> values, bool addEmptyKey = false)
        {
            values.ThrowOnNullArgument(nameof(values));
            if (data.TryGetValue(key, out var v))
            {
                v.InsertRange(index, values);
            }
            else
            {
                // For a new key the list starts empty, so InsertRange only succeeds when index is
                // 0; any other index is passed on to the list unchecked.
                var newValue = new EquatableList<TValue>(ValueComparer);
                newValue.InsertRange(index, values);
                if (newValue.Count > 0 | addEmptyKey)
                {
                    data[key] = newValue;
                }
            }
        }
        /// <summary>
        /// Creates a subset of a one-to-many-ordered dictionary based off of a given subset of keys.
        /// </summary>
        /// <param name="keyOrder">The order the keys should appear in the resulting collection.</param>
        /// <param name="keys">The keys to include in the subset.</param>
        public OneToManyOrderedDictionary<TKey, TValue> Subset(SubsetKeyOrder keyOrder, params TKey[] keys)
        {
            keys.ThrowOnNullArgument(nameof(keys));

            // The inner dictionary works out which keys appear and in what order for the given
            // keyOrder; how keys that are absent or duplicated are handled is left to it.
            var subset = data.Subset(keyOrder, keys);
            var result = new OneToManyOrderedDictionary<TKey, TValue>(KeyComparer, ValueComparer);

            foreach (var r in subset)
            {
                // AddRange is called with addEmptyKey false, so keys whose lists are empty in the
                // source do not appear in the subset.
                result.AddRange(r.Key, r.Value);
            }

            return result;
        }
        /// <summary>
        /// Creates a subset of a one-to-many-ordered dictionary based off of the results of a given predicate.
        /// </summary>
        /// <param name="predicate">The predicate function to 'filter' by, where the first parameter is the element of the
        /// collection, and the second is its related index. Return true to include the item, false to skip it.</param>
        public OneToManyOrderedDictionary<TKey, TValue> Subset(Func<TKey, int, bool> predicate)
        {
            predicate.ThrowOnNullArgument(nameof(predicate));

            // The predicate receives each key with its position in the current key order, and the
            // chosen keys keep that order.
            return Subset(SubsetKeyOrder.SourceCollectionOrder, Keys.Where((k, i) => predicate(k, i)).ToArray());
        }
        IOneToManyOrderedDictionary<TKey, TValue> IOneToManyOrderedDictionary<TKey, TValue>.Subset(SubsetKeyOrder keyOrder, params TKey[] keys)
            => Subset(keyOrder, keys);
        IOneToManyOrderedDictionary<TKey, TValue> IOneToManyOrderedDictionary<TKey, TValue>.Subset(Func<TKey, int, bool> predicate)
            => Subset(predicate);
        /// <summary>
        /// Attempts to retrieve a list of values from a given key, and returns if the get operation was successful.
        /// </summary>
        /// <param name="key">The key to retrieve.</param>
        /// <param name="values">The list of values contained within the dictionary. If the get operation is not successful,
        /// this will be null.</param>
        public bool TryGetValues(TKey key, out EquatableList<TValue> values)
        {
            if (data.TryGetValue(key, out var v))
            {
                // Returns a new list holding the same elements, so adding to or removing from it
                // does not change the dictionary. The elements themselves are not cloned.
                values = new EquatableList<TValue>(v, ValueComparer);
                return true;
            }
            else
            {
                values = null;
                return false;
            }
        }
        /// <summary>
        /// The explicit interface form forwards to the public overload, so it also hands out a
        /// separate list, or null when the key is missing.
        /// </summary>
        bool IOneToManyOrderedDictionary<TKey, TValue>.TryGetValues(TKey key, out IEquatableList<TValue> values)
        {
            bool result = TryGetValues(key, out var v);
            values = v;
            return result;
        }
        /// <summary>
        /// Searches the associated key's list for an element using the default comparer and returns the zero-based
        /// index of the element. If the key is not found, this method will return -1.
        /// </summary>
        /// <param name="key">The key to reference.</param>
        /// <param name="value">The value to search for in the sorted list.</param>
        public int BinarySearch(TKey key, TValue value)
        {
            if (data.TryGetValue(key, out var v))
            {
                // A missing key gives -1 here, unlike IndexOf and FindLastIndex, which give -2, so
                // a -1 result cannot tell a missing key from whatever the list search returns.
                return v.BinarySearch(value);
            }
            else return -1;
        }
        /// <summary>
        /// Searches the associated key's list for an element using the specified comparer and returns the zero-based
        /// index of the element. If the key is not found, this method will return -1.
        /// </summary>
        /// <param name="key">The key to reference.</param>
        /// <param name="value">The value to search for in the sorted list.</param>
        /// <param name="valueComparer">The value comparer to use for the binary search.</param>
        /// <exception cref="ArgumentNullException"></exception>
        public int BinarySearch(TKey key, TValue value, IComparer<TValue> valueComparer)
        {
            valueComparer.ThrowOnNullArgument(nameof(valueComparer));
            if (data.TryGetValue(key, out var values))
            {
                return values.BinarySearch(value, valueComparer);
            }
            else return -1;
        }
        /// <summary>
        /// Searches the associated key's list for an element using the specified comparer and returns the zero-based
        /// index of the element. If the key is not found, this method will return -1.
        /// </summary>
        /// <param name="key">The key to reference.</param>
        /// <param name="index">The starting index of the range to search.</param>
        /// <param name="count">The range of values to search.</param>
        /// <param name="valueComparer">The value comparer to use for the binary search.</param>
        /// <param name="value">The value to search for in the sorted list.</param>
        /// <exception cref="ArgumentNullException"></exception>
        public int BinarySearch(TKey key, int index, int count, TValue value, IComparer<TValue> valueComparer)
        {
            valueComparer.ThrowOnNullArgument(nameof(valueComparer));
            if (data.TryGetValue(key, out var values))
            {
                return values.BinarySearch(index, count, value, valueComparer);
            }
            else return -1;
        }
        /// <summary>
        /// Searches for an element that matches the conditions defined by the specified predicate, and returns true if the
        /// item was found.
        /// </summary>
        /// <param name="key">The key to reference.</param>
        /// <param name="match">The predicate to use when searching for the item.</param>
        /// <param name="result">The item, if found.</param>
        /// <exception cref="ArgumentNullException"></exception>
        public bool Find(TKey key, Func<TValue, bool> match, out TValue result)
        {
            match.ThrowOnNullArgument(nameof(match));
            if (data.TryGetValue(key, out var values))
            {
                foreach (var item in values)
                {
                    if (match(item))
                    {
                        result = item;
                        return true;
                    }
                }
            }
            // When the key is missing or nothing matches, result is default(TValue), which for
            // value types cannot be told apart from a real match; check the return value instead.
            result = default;
            return false;
        }
        /// <summary>
        /// Gets all of the elements that match the conditions defined by the specified predicate, using the specified key.
        /// </summary>
        /// <param name="key">The key to reference.</param>
        /// <param name="match">The predicate to use when searching for the item.</param>
        /// <exception cref="ArgumentNullException"></exception>
        public EquatableList<TValue> FindAll(TKey key, Func<TValue, bool> match)
        {
            match.ThrowOnNullArgument(nameof(match));
            var result = new EquatableList<TValue>(ValueComparer);
            if (data.TryGetValue(key, out var v))
            {
                // The result is a new list; a missing key gives an empty list rather than null.
                result.AddRange(v.Where(match));
            }
            return result;
        }
        IEquatableList<TValue> IOneToManyOrderedDictionary<TKey, TValue>.FindAll(TKey key, Func<TValue, bool> match)
            => FindAll(key, match);
        /// <summary>
        /// Searches for an element's last instance that matches the conditions defined by the specified predicate, using the
        /// specified key.
        /// </summary>
        /// <param name="key">The key to reference.</param>
        /// <param name="match">The predicate to use when searching for the item.</param>
        /// <param name="result">The item, if found.</param>
        /// <exception cref="ArgumentNullException"></exception>
        public bool FindLast(TKey key, Func<TValue, bool> match, out TValue result)
        {
            match.ThrowOnNullArgument(nameof(match));
            if (data.TryGetValue(key, out var v))
            {
                // Enumerable.Reverse walks a buffered copy, so the stored list itself is not
                // reordered.
                foreach (var item in Enumerable.Reverse(v))
                {
                    if (match(item))
                    {
                        result = item;
                        return true;
                    }
                }
            }
            result = default;
            return false;
        }
        /// <summary>
        /// Searches for an element that matches the conditions defined by the specified predicate, using the
        /// specfied key, and returns the zero-based index of the last occurrence within the entire list.
        /// </summary>
        /// <param name="key">The key to reference.</param>
        /// <param name="match">The predicate to use when searching for the item.</param>
        /// <exception cref="ArgumentNullException"></exception>
        public int FindLastIndex(TKey key, Func<TValue, bool> match)
        {
            match.ThrowOnNullArgument(nameof(match));
            if (data.TryGetValue(key, out var v))
            {
                return v.FindLastIndex(match);
            }
            // A missing key gives -2, which no list search returns, so callers can tell "no such
            // key" apart from the list's own -1 for "not found in the list".
            return -2;
        }
        /// <summary>
        /// Searches for an element that matches the conditions defined by the specified predicate, using the
        /// specfied key, and returns the zero-based index of the last occurrence within the range of elements in the
        /// <see cref="EquatableList{T}"/> object that extends from the beginning of the <see cref="EquatableList{T}"/> object
        /// to the specified index.
        /// </summary>
        /// <param name="key">The key to reference.</param>
        /// <param name="startIndex">The zero-based starting index of the backward search.</param>
        /// <param name="match">The predicate to use when searching for the item.</param>
        /// <exception cref="ArgumentNullException"></exception>
        public int FindLastIndex(TKey key, int startIndex, Func<TValue, bool> match)
        {
            match.ThrowOnNullArgument(nameof(match));
            if (data.TryGetValue(key, out var v))
            {
                return v.FindLastIndex(startIndex, match);
            }
            return -2;
        }
        /// <summary>
        /// Searches for an element that matches the conditions defined by the specified predicate, using the
        /// specfied key, and returns the zero-based index of the last occurrence within the range of elements
        /// in the <see cref="EquatableList{T}"/> object that contains the specified number of elements and
        /// ends at the specified index.
        /// </summary>
        /// <param name="key">The key to reference.</param>
        /// <param name="startIndex">The zero-based starting index of the backward search.</param>
        /// <param name="count">The number of elements in the section to search.</param>
        /// <param name="match">The predicate to use when searching for the item.</param>
        /// <exception cref="ArgumentNullException"></exception>
        public int FindLastIndex(TKey key, int startIndex, int count, Func<TValue, bool> match)
        {
            match.ThrowOnNullArgument(nameof(match));
            if (data.TryGetValue(key, out var v))
            {
                return v.FindLastIndex(startIndex, count, match);
            }
            return -2;
        }
        /// <summary>
        /// Searches for an element, using the specified key, and returns the zero-based index of the first occurrence
        /// within the entire list.
        /// </summary>
        /// <param name="key">The key to reference.</param>
        /// <param name="value">The element to locate.</param>
        public int IndexOf(TKey key, TValue value)
        {
            if (data.TryGetValue(key, out var v))
            {
                return v.IndexOf(value);
            }
            // -2 means the key is absent; -1 comes from the list and means the key exists but the
            // value was not found in its list.
            return -2;
        }
        /// <summary>
        /// Searches for an element, using the specified key, and returns the zero-based index of the first occurrence
        /// within the range of elements in the <see cref="EquatableList{T}"/> object
        /// that extends from the specified index to the last element.
        /// </summary>
        /// <param name="key">The key to reference.</param>
        /// <param name="value">The element to locate.</param>
        /// <param name="startIndex">The zero-based starting index of the search.</param>
        public int IndexOf(TKey key, TValue value, int startIndex)
        {
            if (data.TryGetValue(key, out var v))
            {
                return v.IndexOf(value, startIndex);
            }
            return -2;
        }
        /// <summary>
        /// Searches for an element, using the specified key, and returns the zero-based index of the first occurrence
        /// within the range of elements in the <see cref="EquatableList{T}"/> object that starts at the specified index
        /// and contains the specified number of elements.
        /// </summary>
        /// <param name="key">The key to reference.</param>
        /// <param name="value">The element to locate.</param>
        /// <param name="startIndex">The zero-based starting index of the search.</param>
        /// <param name="count">The number of elements in the section to search.</param>
        public int IndexOf(TKey key, TValue value, int startIndex, int count)
        {
            if (data.TryGetValue(key, out var v))
            {
                return v.IndexOf(value, startIndex, count);
            }
            return -2;
        }
        /// <summary>
        /// Searches for an element, using the specified key, and returns the zero-based index of the last occurrence
        /// within the entire collection.
        /// </summary>
        /// <param name="key">The key to reference.</param>
        /// <param name="value">The element to locate.</param>
        public int LastIndexOf(TKey key, TValue value)
        {
            if (data.TryGetValue(key, out var v))
            {
                return v.LastIndexOf(value);
            }
            return -2;
        }
        /// <summary>
        /// Searches for an element, using the specified key, and returns the zero-based index of the last occurrence
        /// within the range of elements in the <see cref="EquatableList{T}"/> object
        /// that extends from the first element to the specified index.
        /// </summary>
        /// <param name="key">The key to reference.</param>
        /// <param name="value">The element to locate.</param>
        /// <param name="startIndex">The zero-based starting index of the search.</param>
        public int LastIndexOf(TKey key, TValue value, int startIndex)
        {
            if (data.TryGetValue(key, out var v))
            {
                return v.LastIndexOf(value, startIndex);
            }
            return -2;
        }
        /// <summary>
        /// Searches for an element, using the specified key, and returns the zero-based index of the last occurrence
        /// within the range of elements in the <see cref="EquatableList{T}"/> object that contains the specified
        /// number of elements and ends at the specified index.
        /// </summary>
        /// <param name="key">The key to search for the element.</param>
        /// <param name="value">The element to locate.</param>
        /// <param name="startIndex">The zero-based starting index of the search.</param>
        /// <param name="count">The number of elements in the section to search.</param>
        public int LastIndexOf(TKey key, TValue value, int startIndex, int count)
        {
            if (data.TryGetValue(key, out var v))
            {
                return v.LastIndexOf(value, startIndex, count);
            }
            return -2;
        }
        /// <summary>
        /// Sorts the elements in a key's list using a specified comparison.
        /// </summary>
        /// <param name="key">The key to reference.</param>
        /// <param name="comparison">The comparison method to sort by.</param>
        /// <exception cref="ArgumentNullException"></exception>
        /// <exception cref="KeyNotFoundException{TKey}"></exception>
        public void Sort(TKey key, Comparison<TValue> comparison)
        {
            comparison.ThrowOnNullArgument(nameof(comparison));
            if (data.TryGetValue(key, out var values))
            {
                values.Sort(comparison);
            }
            else throw new KeyNotFoundException<TKey>(key);
        }
        /// <summary>
        /// Sorts the elements in a key's list using the default comparer.
        /// </summary>
        /// <param name="key">The key to reference.</param>
        /// <exception cref="KeyNotFoundException{TKey}"></exception>
        public void Sort(TKey key)
        {
            if (data.TryGetValue(key, out var values))
            {
                values.Sort();
            }
            else throw new KeyNotFoundException<TKey>(key);
        }
        /// <summary>
        /// Sorts a range of elements in a key's list using a specified comparer.
        /// </summary>
        /// <param name="key">The key to reference.</param>
        /// <param name="index">The starting index of the range to sort.</param>
        /// <param name="count">The length of the range to sort.</param>
        /// <param name="comparer">The comparison method to use when sorting.</param>
        /// <exception cref="ArgumentNullException"></exception>
        /// <exception cref="KeyNotFoundException{TKey}"></exception>
        public void Sort(TKey key, int index, int count, IComparer<TValue> comparer)
        {
            comparer.ThrowOnNullArgument(nameof(comparer));
            if (data.TryGetValue(key, out var values))
            {
                values.Sort(index, count, comparer);
            }
            else throw new KeyNotFoundException<TKey>(key);
        }
        /// <summary>
        /// Sorts the elements in a key's list using a specified comparer.
        /// </summary>
        /// <param name="key">The key to reference.</param>
        /// <param name="comparer">The comparison method to use when sorting.</param>
        /// <exception cref="ArgumentNullException"></exception>
        /// <exception cref="KeyNotFoundException{TKey}"></exception>
        public void Sort(TKey key, IComparer<TValue> comparer)
        {
            comparer.ThrowOnNullArgument(nameof(comparer));
            if (data.TryGetValue(key, out var values))
            {
                values.Sort(comparer);
            }
            else throw new KeyNotFoundException<TKey>(key);
        }
        /// <summary>
        /// Reverses the elements in a given key's list.
        /// </summary>
        /// <param name="key">The key to reverse the elements of.</param>
        /// <exception cref="KeyNotFoundException{TKey}"></exception>
        public void Reverse(TKey key)
        {
            if (data.TryGetValue(key, out var values))
            {
                values.Reverse();
            }
            else throw new KeyNotFoundException<TKey>(key);
        }
        /// <summary>
        /// Reverses the elements in a range within a given key's list.
        /// </summary>
        /// <param name="key">The key to reverse the elements of.</param>
        /// <param name="startIndex">The starting index of the range to reverse.</param>
        /// <param name="count">The length of the range to reverse.</param>
        /// <exception cref="KeyNotFoundException{TKey}"></exception>
        public void Reverse(TKey key, int startIndex, int count)
        {
            if (data.TryGetValue(key, out var values))
            {
                values.Reverse(startIndex, count);
            }
            else throw new KeyNotFoundException<TKey>(key);
        }
        /// <summary>
        /// Creates a shallow copy of a range of elements in a key's list.
        /// </summary>
        /// <param name="key">The key to copy the elements of.</param>
        /// <param name="startIndex">The startinging index of the range to copy.</param>
        /// <param name="count">The length of the range to copy.</param>
        /// <exception cref="KeyNotFoundException{TKey}"></exception>
        public EquatableList<TValue> GetRange(TKey key, int startIndex, int count)
        {
            if (data.TryGetValue(key, out var values))
            {
                return values.GetRange(startIndex, count);
            }
            else throw new KeyNotFoundException<TKey>(key);
        }
        IEquatableList<TValue> IOneToManyOrderedDictionary<TKey, TValue>.GetRange(TKey key, int startIndex, int count)
            => GetRange(key, startIndex, count);
        /// <summary>
        /// Removes a range of values at the specified index for the associated key.
        /// </summary>
        /// <param name="key">The key to remove the range of values from.</param>
        /// <param name="index">The index of the range to remove.</param>
        /// <param name="count">The count of the range to remove.</param>
        /// <param name="removeEmptyKey">A value indicating whether to remove the key if the value list is empty.</param>
        public void RemoveRange(TKey key, int index, int count, bool removeEmptyKey = true)
        {
            // A missing key is a no-op, with no exception and no return value, unlike RemoveAt and
            // Sort.
            if (data.TryGetValue(key, out var values))
            {
                values.RemoveRange(index, count);
                if (removeEmptyKey && values.Count == 0)
                {
                    Keys.Remove(key);
                }
            }
        }
        /// <summary>
        /// Returns a value indicating whether a give key-value pair exists in the collection.
        /// </summary>
        /// <param name="key">The key to check for.</param>
        /// <param name="value">The value to check for.</param>
        public bool Contains(TKey key, TValue value)
            => data.TryGetValue(key, out var item) && item.Contains(value);

        /// <summary>
        /// Determines if two one-to-many dictionaries are value-equal to each other.
        /// </summary>
        /// <param name="other">The other instance.</param>
        public bool ValueEquals(IOneToManyOrderedDictionary<TKey, TValue> other)
        {
            if (other == null) return false;
            // Comparing counts first avoids the sequence and per-key checks when the sizes differ.
            if (Keys.Count != other.Keys.Count) return false;

            // Both sides' comparers are combined so that the result does not depend on which
            // dictionary's comparer is used; how they combine is decided by MultiEqualityComparer.
            var keyComparer = new MultiEqualityComparer<TKey>(KeyComparer, other.KeyComparer);
            var valueComparer = new MultiEqualityComparer<TValue>(ValueComparer, other.ValueComparer);

            // Keys must match position by position, so equal key sets in a different order are not
            // equal.
            if (!Keys.SequenceEqual(other.Keys, keyComparer)) return false;

            // This relies on Items[i] being the i-th key in Keys order on both sides; that holds
            // here because the keys were already checked to be sequence-equal.
            for (int i = 0; i < Keys.Count; i++)
            {
                // The count check lets unequal lengths fail before walking both lists element by
                // element.
                if (Items[i].Values.Count != other.Items[i].Values.Count) return false;
                if (!Items[i].Values.SequenceEqual(other.Items[i].Values, valueComparer)) return false;
            }

            return true;
        }
        /// <summary>
        /// This mirrors the overload above for read-only views, so a dictionary and its AsReadOnly
        /// wrapper can compare equal.
        /// </summary>
        public bool ValueEquals(IOneToManyOrderedReadOnlyDictionary<TKey, TValue> other)
        {
            if (other == null) return false;
            if (Keys.Count != other.Keys.Count) return false;

            var keyComparer = new MultiEqualityComparer<TKey>(KeyComparer, other.KeyComparer);
            var valueComparer = new MultiEqualityComparer<TValue>(ValueComparer, other.ValueComparer);

            if (!Keys.SequenceEqual(other.Keys, keyComparer)) return false;

            for (int i = 0; i < Keys.Count; i++)
            {
                if (Items[i].Values.Count != other.Items[i].Values.Count) return false;
                if (!Items[i].Values.SequenceEqual(other.Items[i].Values, valueComparer)) return false;
            }

            return true;
        }

        /// <summary>
        /// Gets the shallow hashcode for this instance, which assumes keys are sorted.
        /// </summary>
        public int GetValueHashCode()
        {
            // Keys are visited in their stored order, so two dictionaries holding the same keys in
            // a different order usually hash differently, matching ValueEquals, which compares
            // keys in sequence.
            int hash = -1251532141;

            foreach (var key in Keys)
            {
                // This uses the default value-equatable comparer rather than KeyComparer, so the
                // hash does not follow a custom key comparer. Integer overflow wraps in the
                // default unchecked context rather than throwing.
                hash = hash * -1521134295 + ValueEquatableEqualityComparer<TKey>.Instance.GetHashCode(key);
                // Each key's values are hashed through the indexer's read-only view, in list
                // order, so reordering a key's values changes the hash.
                hash = hash * -1521134295 + EnumerableExtensions.GetValueHashCode<TValue>(this[key], false);
            }

            return hash;
        }

        /// <summary>
        /// Gets the <see cref="IEnumerator"/> of <see cref="KeyMultiValuePair{TKey, TValue}"/> items in this collection.
        /// </summary>
        public IEnumerator<KeyMultiValuePair<TKey, TValue>> GetEnumerator()
            => Items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator()
            => GetEnumerator();

        /// <summary>
        /// Creates a copy of this collection.
        /// </summary>
        public OneToManyOrderedDictionary<TKey, TValue> Copy()
            => new OneToManyOrderedDictionary<TKey, TValue>((IOneToManyOrderedDictionary<TKey, TValue>)this);
        /// <summary>
        /// Wraps this collection as a <see cref="IOneToManyOrderedReadOnlyDictionary{TKey, TValue}"/> object.
        /// </summary>
        public IOneToManyOrderedReadOnlyDictionary<TKey, TValue> AsReadOnly()
            => new OneToManyOrderedReadOnlyDictionaryWrapper<TKey, TValue>(this);
        IOneToManyOrderedDictionary<TKey, TValue> IShallowCopyable<IOneToManyOrderedDictionary<TKey, TValue>>.Copy()
            => Copy();

        /// <summary>
        /// An indexable order key collection that modifies the underlying oneToManyOrderedDictionary
        /// instance.
        /// </summary>
        private class OneToManyOrderedModifiableOrderedKeyCollection : ModifiableOrderedKeyCollection<TKey>
        {
            private OneToOneOrderedDictionary<TKey, EquatableList<TValue>> Source { get; }
            private IEqualityComparer<TValue> ValueComparer { get; }

            public OneToManyOrderedModifiableOrderedKeyCollection(
                OneToOneOrderedDictionary<TKey, EquatableList<TValue>> source, IEqualityComparer<TValue> valueComparer)
            {
                Source = source;
                ValueComparer = valueComparer;
            }

            public override TKey this[int index] => Source.Keys[index];
            public override int Count => Source.Keys.Count;
            public override IEqualityComparer<TKey> KeyComparer => Source.KeyComparer;
            public override bool Add(TKey key)
            {
                // Returns false without changing anything when the key is already present, so an
                // existing list is never replaced.
                if (Source.Keys.Contains(key)) return false;
                // A key added through Keys gets an empty list that uses the same value comparer as
                // the lists the dictionary creates.
                Source.Add(key, new EquatableList<TValue>(ValueComparer));
                return true;
            }
            /// <summary>
            /// Clearing the keys clears the dictionary; this behaves the same as the outer Clear.
            /// </summary>
            public override void Clear() => Source.Keys.Clear();
            public override bool Contains(TKey key) => Source.Keys.Contains(key);
            public override IEnumerator<TKey> GetEnumerator() => Source.Keys.GetEnumerator();
            public override int IndexOf(TKey key) => Source.Keys.IndexOf(key);
            /// <summary>
            /// A key inserted at an index also gets an empty list, so every key always has a list.
            /// </summary>
            public override void Insert(int index, TKey key) => Source.Insert(index, key, new EquatableList<TValue>(ValueComparer));
            public override void MoveIndexToFirst(int index) => Source.Keys.MoveIndexToFirst(index);
            public override void MoveIndexToLast(int index) => Source.Keys.MoveIndexToLast(index);
            public override void MoveToFirst(TKey key) => Source.Keys.MoveToFirst(key);
            public override void MoveToLast(TKey key) => Source.Keys.MoveToLast(key);
            public override bool Remove(TKey key) => Source.Keys.Remove(key);
            public override void RemoveAt(int index) => Source.Keys.RemoveAt(index);
            public override void Reorder(int index, int destinationIndex) => Source.Keys.Reorder(index, destinationIndex);
            /// <summary>
            /// Swapping goes through this collection's own reorder members rather than straight to
            /// the source keys.
            /// </summary>
            public override void Swap(int i, int j) => Reorderable.Swap<TKey>(this, i, j);
            public override void Reverse() => Source.Keys.Reverse();
        }

        /// <summary>
        /// Implementation of IEqualityComparer for EquatableList
        /// </summary>
        private class ListValueComparer : IEqualityComparer<EquatableList<TValue>>
        {
            private IEqualityComparer<TValue> ValueComparer { get; }

            public ListValueComparer(IEqualityComparer<TValue> valueComparer)
            {
                ValueComparer = valueComparer;
            }

            /// <summary>
            /// Lists are equal only when they hold the same elements in the same order.
            /// </summary>
            public bool Equals(EquatableList<TValue> x, EquatableList<TValue> y) => x.SequenceEqual(y, ValueComparer);
            /// <summary>
            /// The hash comes from the list's own value hash, which does not use ValueComparer; a
            /// custom comparer that equates different values may therefore give equal lists
            /// different hashes.
            /// </summary>
            public int GetHashCode(EquatableList<TValue> obj) => obj.GetValueHashCode();
        }

        /// <summary>
        /// An enumeration of items in this collection that allows getting indexed items.
        /// </summary>
        private class ItemsIndexableEnumerable : IIndexableEnumerable<KeyMultiValuePair<TKey, TValue>>
        {
            private OneToManyOrderedDictionary<TKey, TValue> Source { get; }

            public ItemsIndexableEnumerable(OneToManyOrderedDictionary<TKey, TValue> source)
                => Source = source;

            public KeyMultiValuePair<TKey, TValue> this[int index]
            {
                get
                {
                    // Index range checking is left to the key collection, so an out-of-range index
                    // fails there.
                    var key = Source.Keys[index];
                    // Each access builds a new pair around a live view of the key's list; the pair
                    // is not cached.
                    return new KeyMultiValuePair<TKey, TValue>(key, Source[key]);
                }
            }
            object IIndexableEnumerable.this[int index] => this[index];

            public int Count => Source.Keys.Count;

            public IEnumerator<KeyMultiValuePair<TKey, TValue>> GetEnumerator()
            {
                // Iterating reads the live key collection, so changing the keys while iterating
                // fails or gives undefined results, depending on the key collection.
                foreach (var key in Source.Keys)
                {
                    yield return new KeyMultiValuePair<TKey, TValue>(key, Source[key]);
                }
            }
            IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
        }
    }
}
