using System;
using System.Collections;
using System.Collections.Generic;
using SolreTra.Tools.Useful.Extensions.Exceptions;

namespace SolreTra.Tools.Useful.Collections
{
    /// <inheritdoc />
    /// <summary>
    /// Represents a read-only, ordered one-to-many dictionary where one value is associated with multiple keys, and keys can have multiple values assigned.
    /// The dictionary maintains the order of the key/value pairs and allows for flexible access to both keys and values.
    /// This class is designed to enforce read-only behavior for the underlying dictionary.
    /// </summary>
    /// <typeparam name="TKey">The type of the keys in the dictionary.</typeparam>
    /// <typeparam name="TValue">The type of the values associated with the keys.</typeparam>
    public class OneToManyOrderedReadOnlyDictionaryWrapper<TKey, TValue> : IOneToManyOrderedReadOnlyDictionary<TKey, TValue>
    {
        /// <summary>
        /// Gets the underlying source dictionary that holds the data.
        /// </summary>
        private IOneToManyOrderedDictionary<TKey, TValue> Source { get; }

        /// <summary>
        /// Initializes a new instance of <see cref="OneToManyOrderedReadOnlyDictionaryWrapper{TKey,TValue}"/>.
        /// </summary>
        /// <param name="source">The source dictionary to wrap as read-only.</param>
        /// <exception cref="ArgumentNullException">When <paramref name="source"/> is null.</exception>
        public OneToManyOrderedReadOnlyDictionaryWrapper(IOneToManyOrderedDictionary<TKey, TValue> source)
        {
            // The null check must come first, because the next line reads Source.Keys and would
            // otherwise fail with a NullReferenceException instead of the documented
            // ArgumentNullException.
            Source = source.ThrowOnNullArgument(nameof(source));
            // The ordered key view is built once here and held, so it keeps the source's key order
            // without building a new wrapper on each access.
            Keys = Source.Keys.AsReadOnly();
        }

        /// <summary>
        /// Gets the collection of values associated with the specified key.
        /// </summary>
        /// <param name="key">The key whose values are to be retrieved.</param>
        /// <returns>An <see cref="IIndexableEnumerable{TValue}"/> representing the values associated with the specified key.</returns>
        /// <exception cref="InvalidOperationException">Thrown if the key does not exist in the dictionary.</exception>
        public IIndexableEnumerable<TValue> this[TKey key] => Source[key];

        /// <summary>
        /// Gets the collection of key-multi-value pairs in enumerable form.
        /// </summary>
        public IIndexableEnumerable<KeyMultiValuePair<TKey, TValue>> Items => Source.Items;

        /// <summary>
        /// Gets a collection of all the keys in the dictionary in their order.
        /// </summary>
        public ReadOnlyOrderedKeyCollection<TKey> Keys { get; }

        /// <summary>
        /// Gets the comparer used to compare the keys in the dictionary.
        /// </summary>
        /// <returns>The comparer used to compare the keys in the dictionary.</returns>
        public IEqualityComparer<TKey> KeyComparer
        {
            // The comparer is read from the source on every access, so this view always uses the
            // source's current comparer.
            get { return Source.KeyComparer; }
        }

        /// <summary>
        /// Gets the comparer used to compare the values in the dictionary.
        /// </summary>
        /// <returns>The comparer used to compare the values in the dictionary.</returns>
        public IEqualityComparer<TValue> ValueComparer
        {
            get { return Source.ValueComparer; }
        }

        /// <summary>
        /// Gets the number of key-multi-value pairs contained in the dictionary.
        /// </summary>
        /// <returns>The number of key-multi-value pairs contained in the dictionary.</returns>
        private int Count { get; }

        /// <summary>
        /// Searches the key's value set with its keys for the given key and value by using the default comparer for that value type.
        /// </summary>
        /// <param name="key">The key of the value set being searched.</param>
        /// <param name="value">The value being searched for.</param>
        /// <returns>
        /// The zero-based index of the <paramref name="value" /> in the key's value set, if <paramref name="value" /> is found.
        /// If the value is not found and value is less than one or more elements in the value set,
        /// a negative number which is the bitwise complement of the index of the first
        /// element that is larger than value.
        /// If the value is not found and value is greater than any of the elements in
        /// the key's value set, a negative number which is the bitwise complement of
        /// (the index of the last element plus 1).
        /// If the key does not exist in the dictionary.
        /// </returns>
        /// <exception cref="System.InvalidOperationException">
        /// The key does not exist in the
        /// dictionary.
        /// </exception>
        /// <exception cref="System.ArgumentNullException">
        /// value is null, and T is a reference
        /// type.
        /// </exception>
        public int BinarySearch(TKey key, TValue value)
        {
            // This searches only the value list of the given key, not the whole dictionary. The
            // list must already be sorted for the result to mean anything. A negative result is
            // the complement of the insertion index within that key's list.
            return Source.BinarySearch(key, value);
        }

        /// <summary>
        /// Searches the key's value set with its keys for the given key and value by using the specified comparer.
        /// </summary>
        /// <param name="key">The key of the value set being searched.</param>
        /// <param name="value">The value being searched for.</param>
        /// <param name="valueComparer">The comparer to use when searching the key's value set.</param>
        /// <returns>
        /// The zero-based index of the <paramref name="value" /> in the key's value set, if <paramref name="value" /> is found.
        /// If the value is not found and value is less than one or more elements in the value set,
        /// a negative number which is the bitwise complement of the index of the first
        /// element that is larger than value.
        /// If the value is not found and value is greater than any of the elements in
        /// the key's value set, a negative number which is the bitwise complement of
        /// (the index of the last element plus 1).
        /// If the key does not exist in the dictionary.
        /// </returns>
        /// <exception cref="System.InvalidOperationException">
        /// The key does not exist in the
        /// dictionary.
        /// </exception>
        /// <exception cref="System.ArgumentNullException">
        /// value is null, and T is a reference
        /// type.
        /// </exception>
        public int BinarySearch(TKey key, TValue value, IComparer<TValue> valueComparer)
        {
            // The comparer given here orders values for this search only, and it should match the
            // order the key's list is sorted in. ValueComparer is used for equality only and plays
            // no part here.
            return Source.BinarySearch(key, value, valueComparer);
        }

        /// <summary>
        /// Searches a range of elements in the key's value set associated with its key for the given key and value with the specified comparer.
        /// </summary>
        /// <param name="key">The key of the value set being searched.</param>
        /// <param name="index">The zero-based starting index of the range to search.</param>
        /// <param name="count">The length of the range to search.</param>
        /// <param name="value">The value being searched for.</param>
        /// <param name="valueComparer">The comparer to use when searching the key's value set.</param>
        /// <returns>
        /// The zero-based index of the <paramref name="value" /> in the key's value set within the specified range,
        /// if <paramref name="value" /> is found.
        /// If the value is not found and value is less than one or more elements in the specified range,
        /// a negative number which is the bitwise complement of the index of the first
        /// element that is larger than value.
        /// If the value is not found and value is greater than any of the elements in
        /// the key's value set within the specified range, a negative number which is the bitwise
        /// complement of (the index of the last element plus 1).
        /// If the key does not exist in the dictionary.
        /// </returns>
        /// <exception cref="System.ArgumentOutOfRangeException">
        /// index
        /// is less than 0.-or-count is less than
        /// 0
        /// </exception>
        /// <exception cref="System.ArgumentException">
        /// index and count do not denote
        /// a valid range in the key's value set associated with its key.
        /// </exception>
        /// <exception cref="System.InvalidOperationException">
        /// The key does not exist in the
        /// dictionary.
        /// </exception>
        /// <exception cref="System.ArgumentNullException">
        /// value is null, and T is a reference
        /// type.
        /// </exception>
        public int BinarySearch(TKey key, int index, int count, TValue value, IComparer<TValue> valueComparer)
        {
            // index and count apply to the key's own value list. For example, index 2 and count 3
            // search positions 2 to 4 of that list only.
            return Source.BinarySearch(key, index, count, value, valueComparer);
        }

        /// <summary>
        /// Determines whether a value exists in the key's value set associated with its key in the dictionary.
        /// </summary>
        /// <param name="key">The key of the value set to look within.</param>
        /// <param name="value">The value to locate in the key's value set.</param>
        /// <returns>True if the value set associated with the specified key contains the specified value, otherwise false.</returns>
        public bool Contains(TKey key, TValue value)
        {
            return Source.Contains(key, value);
        }

        /// <summary>
        /// Finds the first occurrence of a value in the key's value set associated with its key in the dictionary that matches the conditions defined by the specified predicate.
        /// </summary>
        /// <param name="key">The key of the value set to look within.</param>
        /// <param name="match">The predicate to use for matching values in the collection.</param>
        /// <param name="result">When this method returns, contains the first value matching the predicate, or the default value for <typeparamref name="TValue"/> if no match is found.</param>
        /// <returns>True if a value matching the predicate was found in the value set associated with the specified key, otherwise false.</returns>
        public bool Find(TKey key, Func<TValue, bool> match, out TValue result)
        {
            return Source.Find(key, match, out result);
        }

        /// <summary>
        /// Finds all values in the collection of key's value set associated with its key that match the conditions defined by the specified predicate.
        /// </summary>
        /// <param name="key">The key of the value set to look within.</param>
        /// <param name="match">The predicate to use for matching values in the collection.</param>
        /// <returns>A collection containing all values matching the predicate.</returns>
        public IEquatableList<TValue> FindAll(TKey key, Func<TValue, bool> match)
        {
            return Source.FindAll(key, match);
        }

        /// <summary>
        /// Searches for a value in the key's value set associated with its key in the dictionary that matches the conditions defined by the specified predicate, and returns the zero-based index of the last occurrence within the entire key's value set.
        /// </summary>
        /// <param name="key">The key of the value set to look within.</param>
        /// <param name="match">The predicate to use for matching values in the collection.</param>
        /// <param name="result">When this method returns, contains the first value matching the predicate, or the default value for <typeparamref name="TValue"/> if no match is found.</param>
        /// <returns>True if a value matching the predicate was found in the value set associated with the specified key, otherwise false.</returns>
        public bool FindLast(TKey key, Func<TValue, bool> match, out TValue result)
        {
            // This returns the matched value itself, not its index. Use FindLastIndex when the
            // position is needed.
            return Source.FindLast(key, match, out result);
        }

        /// <summary>
        /// Searches for a value in the key's value set associated with its key in the dictionary that matches the conditions defined by the specified predicate, and returns the zero-based index of the last occurrence within the range of elements in the key's value set that contains the specified number of elements.
        /// </summary>
        /// <param name="key">The key of the value set to look within.</param>
        /// <param name="startIndex">The starting point in the key's value set of the backwards search.</param>
        /// <param name="count">The number of elements in the section to search.</param>
        /// <param name="match">The predicate to use for matching values in the collection.</param>
        /// <returns>
        /// The zero-based index of the last occurrence of an element that matches the conditions defined by
        /// <paramref name="match" />, if found; otherwise, –1.
        /// </returns>
        /// <exception cref="System.ArgumentOutOfRangeException">
        /// startIndex is outside the range of valid indexes for the key's value set
        /// within the dictionary.
        /// </exception>
        /// <exception cref="System.ArgumentOutOfRangeException">
        /// count is less than 0.
        /// </exception>
        /// <exception cref="System.ArgumentException">
        /// startIndex and count do not specify a valid section in the key's value
        /// set within the dictionary.
        /// </exception>
        /// <exception cref="System.ArgumentNullException">
        /// match is null.
        /// </exception>
        public int FindLastIndex(TKey key, int startIndex, int count, Func<TValue, bool> match)
        {
            // The search runs backward from startIndex over count elements, within the key's value
            // list. For example, startIndex 5 and count 3 checks positions 5, 4 and 3.
            return Source.FindLastIndex(key, startIndex, count, match);
        }

        /// <summary>
        /// Searches for a value in the key's value set associated with its key in the dictionary that matches the conditions defined by the specified predicate, and returns the zero-based index of the last occurrence within the range of elements in the key's value set that extends from the first element to the specified index.
        /// </summary>
        /// <param name="key">The key of the value set to look within.</param>
        /// <param name="startIndex">The starting point in the key's value set of the backwards search.</param>
        /// <param name="match">The predicate to use for matching values in the collection.</param>
        /// <returns>
        /// The zero-based index of the last occurrence of an element that matches the conditions defined by
        /// <paramref name="match" />, if found; otherwise, –1.
        /// </returns>
        /// <exception cref="System.ArgumentOutOfRangeException">
        /// startIndex is outside the range of valid indexes for the key's value set
        /// within the dictionary.
        /// </exception>
        /// <exception cref="System.ArgumentNullException">
        /// match is null.
        /// </exception>
        public int FindLastIndex(TKey key, int startIndex, Func<TValue, bool> match)
        {
            return Source.FindLastIndex(key, startIndex, match);
        }

        /// <summary>
        /// Searches for a value in the key's value set associated with its key in the dictionary that matches the conditions defined by the specified predicate, and returns the zero-based index of the last occurrence within the key's value set.
        /// </summary>
        /// <param name="key">The key of the value set to look within.</param>
        /// <param name="match">The predicate to use for matching values in the value set.</param>
        /// <returns>
        /// The zero-based index of the last occurrence of an element that matches the conditions defined by
        /// <paramref name="match" />, if found; otherwise, –1.
        /// </returns>
        /// <exception cref="System.ArgumentNullException">
        /// match is null.
        /// </exception>
        public int FindLastIndex(TKey key, Func<TValue, bool> match)
        {
            return Source.FindLastIndex(key, match);
        }

        /// <summary>
        /// Retrieves a range of values from a collection of values associated with a specific key in the dictionary, starting from the specified index.
        /// </summary>
        /// <param name="key">The key of the value set from which to retrieve values.</param>
        /// <param name="startIndex">The starting index of the range.</param>
        /// <param name="count">The number of elements to retrieve.</param>
        /// <returns>The retrieved list of values.</returns>
        public IEquatableList<TValue> GetRange(TKey key, int startIndex, int count)
        {
            // The range comes back as an equatable list taken from the key's values; whether it is
            // a copy depends on the source.
            return Source.GetRange(key, startIndex, count);
        }

        /// <summary>
        /// Returns the zero-based index of the first occurrence of a value in the dictionary's collection of values associated with a specific key which is associated with its key, starting at the beginning of the collection.
        /// </summary>
        /// <param name="key">The key of the value set to look within.</param>
        /// <param name="value">The value being searched for.</param>
        /// <returns>The zero-based index of the first occurrence of the specified value in the one-to-many ordered dictionary's collection of values; otherwise, –1.</returns>
        public int IndexOf(TKey key, TValue value)
        {
            // All index results are positions within the one key's value list, not within the
            // whole dictionary.
            return Source.IndexOf(key, value);
        }

        /// <summary>
        /// Returns the zero-based index of the first occurrence of a value in the dictionary's collection of values associated with a specific key which is associated with its key, within the range of elements in the value set that extends from the specified index to the last element.
        /// </summary>
        /// <param name="key">The key of the value set to look within.</param>
        /// <param name="value">The value being searched for.</param>
        /// <param name="startIndex">The start index of the value set.</param>
        /// <returns>The zero-based index of the first occurrence of the specified value in the one-to-many ordered dictionary's collection within the key's value set; otherwise, –1.</returns>
        public int IndexOf(TKey key, TValue value, int startIndex)
        {
            return Source.IndexOf(key, value, startIndex);
        }

        /// <summary>
        /// Returns the zero-based index of the first occurrence of a value in the dictionary's collection of values associated with a specific key which is associated with its key, within the range of elements in the value set that starts at the specified index and contains the specified number of elements.
        /// </summary>
        /// <param name="key">The key of the value set to look within.</param>
        /// <param name="value">The value being searched for.</param>
        /// <param name="startIndex">The start index of the value set.</param>
        /// <param name="count">The number of elements in the section to search.</param>
        /// <returns>The zero-based index of the first occurrence of the specified value in the one-to-many ordered dictionary's collection within the key's value set; otherwise, –1.</returns>
        public int IndexOf(TKey key, TValue value, int startIndex, int count)
        {
            return Source.IndexOf(key, value, startIndex, count);
        }

        /// <summary>
        /// Returns the zero-based index of the last occurrence of a value in the dictionary's collection of values associated with a specific key which is associated with its key, searching backward from the end of the collection.
        /// </summary>
        /// <param name="key">The key of the value set to look within.</param>
        /// <param name="value">The value being searched for.</param>
        /// <returns>The zero-based index of the last occurrence of the specified value in the one-to-many ordered dictionary's collection; otherwise, –1.</returns>
        public int LastIndexOf(TKey key, TValue value)
        {
            return Source.LastIndexOf(key, value);
        }

        /// <summary>
        /// Returns the zero-based index of the last occurrence of a value in the dictionary's collection of values associated with a specific key which is associated with its key, searching backward from the end of the collection to the specified index.
        /// </summary>
        /// <param name="key">The key of the value set to look within.</param>
        /// <param name="value">The value being searched for.</param>
        /// <param name="startIndex">The starting index of the backward search.</param>
        /// <returns>The zero-based index of the last occurrence of the specified value in the one-to-many ordered dictionary's collection; otherwise, –1.</returns>
        public int LastIndexOf(TKey key, TValue value, int startIndex)
        {
            return Source.LastIndexOf(key, value, startIndex);
        }

        /// <summary>
        /// Returns the zero-based index of the last occurrence of a value in the dictionary's collection of values associated with a specific key which is associated with its key, searching backward from the end of the collection to the specified index and containing the specified number of elements.
        /// </summary>
        /// <param name="key">The key of the value set to look within.</param>
        /// <param name="value">The value being searched for.</param>
        /// <param name="startIndex">The starting index of the backward search.</param>
        /// <param name="count">The number of elements in the section to search.</param>
        /// <returns>The zero-based index of the last occurrence of the specified value in the one-to-many ordered dictionary's collection; otherwise, –1.</returns>
        public int LastIndexOf(TKey key, TValue value, int startIndex, int count)
        {
            return Source.LastIndexOf(key, value, startIndex, count);
        }

        /// <summary>
        /// Attempts to retrieve the values associated with the specified key in the dictionary.
        /// </summary>
        /// <param name="key">The key whose associated values are to be retrieved.</param>
        /// <param name="values">
        /// When this method returns, contains the values associated with the specified key, if the key is found in the dictionary;
        /// otherwise, an empty collection is returned. This parameter is passed uninitialized.
        /// </param>
        /// <returns>
        /// True if the dictionary contains values for the specified key; otherwise, false.
        /// </returns>
        /// <exception cref="ArgumentNullException">Thrown if the key is null.</exception>
        public bool TryGetValues(TKey key, out IEquatableList<TValue> values)
        {
            // The out value is passed straight through from the source, so what it holds when the
            // key is missing is whatever the source sets.
            return Source.TryGetValues(key, out values);
        }

        /// <summary>
        /// Determines whether the ordered one-to-many dictionary is value-equal to another instance of <see cref="SolreTra.Tools.Useful.Collections.IOneToManyOrderedReadOnlyDictionary{TKey, TValue}" />.
        /// </summary>
        /// <param name="other">The ordered one-to-many dictionary to compare against.</param>
        /// <returns>True if both dictionaries are value-equal; otherwise false.</returns>
        public bool ValueEquals(IOneToManyOrderedReadOnlyDictionary<TKey, TValue> other)
        {
            return Source.ValueEquals(other);
        }

        /// <summary>
        /// Determines whether the ordered one-to-many dictionary wrapper is value-equal to <see cref="IOneToManyOrderedDictionary{TKey, TValue}" />.
        /// </summary>
        /// <param name="other">The ordered one-to-many dictionary to compare against.</param>
        /// <returns>True if the dictionary and the other instance are value-equal; otherwise false.</returns>
        public bool ValueEquals(IOneToManyOrderedDictionary<TKey, TValue> other)
        {
            return Source.ValueEquals(other);
        }

        /// <summary>
        /// Gets the hash code of the values of the one-to-many ordered dictionary.
        /// </summary>
        /// <returns>An integer containing the value hash code.</returns>
        public int GetValueHashCode()
        {
            return Source.GetValueHashCode();
        }

        /// <summary>
        /// Gets the enumerator for the read-only one-to-many dictionary.
        /// </summary>
        /// <returns>The enumerator for the one-to-many dictionary.</returns>
        public IEnumerator<KeyMultiValuePair<TKey, TValue>> GetEnumerator()
        {
            return Source.GetEnumerator();
        }

        /// <summary>
        /// Gets the enumerator for the read-only one-to-many dictionary.
        /// </summary>
        /// <returns>The enumerator for the one-to-many dictionary.</returns>
        IEnumerator IEnumerable.GetEnumerator()
        {
            return Source.GetEnumerator();
        }

        /// <summary>
        /// Creates a subset of the ordered one-to-many dictionary based on the specified key order and keys.
        /// </summary>
        /// <param name="keyOrder">The key order to use for the subset.</param>
        /// <param name="keys">The keys to include in the subset.</param>
        /// <returns>The ordered one-to-many dictionary subset.</returns>
        public IOneToManyOrderedDictionary<TKey, TValue> Subset(SubsetKeyOrder keyOrder, params TKey[] keys)
        {
            // keyOrder tells the source how to order the keys it picks out. The subset comes back
            // as a mutable dictionary from the source.
            return Source.Subset(keyOrder, keys);
        }

        /// <summary>
        /// Creates a subset of the ordered one-to-many dictionary based on a predicate.
        /// </summary>
        /// <param name="predicate">The predicate to use for the subset.</param>
        /// <returns>The ordered one-to-many dictionary subset.</returns>
        public IOneToManyOrderedDictionary<TKey, TValue> Subset(Func<TKey, int, bool> predicate)
        {
            // The int passed to the predicate is the key's position in key order, so the filter
            // can select by position as well as by key.
            return Source.Subset(predicate);
        }
    }
}
