using System;
using System.Collections;
using System.Collections.Generic;
using SolreTra.Tools.Useful.Extensions.Exceptions;

namespace SolreTra.Tools.Useful.Collections
{
    /// <summary>
    /// Represents a read-only, ordered one-to-many dictionary where one value is associated with multiple keys, and keys can have multiple values assigned.
    /// The dictionary maintains the order of the key/value pairs and allows for flexible access to both keys and values.
    /// This class is designed to enforce read-only behavior for the underlying dictionary.
    /// </summary>
    /// <typeparam name="TKey">The type of the keys in the dictionary.</typeparam>
    /// <typeparam name="TValue">The type of the values associated with the keys.</typeparam>
    public class OneToManyOrderedEntriesReadOnlyDictionary<TKey, TValue> : IOneToManyOrderedEntriesReadOnlyDictionary<TKey, TValue>
    {
        /// <summary>
        /// Gets the underlying source dictionary that holds the data.
        /// </summary>
        private IOneToManyOrderedEntriesDictionary<TKey, TValue> Source { get; }

        /// <summary>
        /// Gets the comparer used to compare keys in the dictionary.
        /// </summary>
        public IEqualityComparer<TKey> KeyComparer => Source.KeyComparer;

        /// <summary>
        /// Gets the comparer used to compare values in the dictionary.
        /// </summary>
        public IEqualityComparer<TValue> ValueComparer => Source.ValueComparer;

        /// <summary>
        /// Gets the number of key/value pairs in the dictionary.
        /// </summary>
        public int Count => Source.Count;

        /// <summary>
        /// Gets an enumerable collection of all the key/value pairs in the dictionary.
        /// </summary>
        public IIndexableEnumerable<KeyValuePair<TKey, TValue>> Items => Source.Items;

        /// <summary>
        /// Gets a collection of all the keys in the dictionary.
        /// </summary>
        public ReadOnlyKeyCollection<TKey> Keys { get; }

        /// <summary>
        /// Gets the values associated with the specified key.
        /// If the key exists, the associated values are returned; otherwise, an empty collection is returned.
        /// </summary>
        /// <param name="key">The key to look up.</param>
        /// <returns>An enumerable collection of values associated with the specified key.</returns>
        public IEnumerable<TValue> this[TKey key] => Source[key];

        /// <summary>
        /// Initializes a new instance of the <see cref="OneToManyOrderedEntriesReadOnlyDictionary{TKey, TValue}"/> class with the specified source dictionary.
        /// </summary>
        /// <param name="source">The source dictionary that contains the key/value pairs.</param>
        /// <exception cref="ArgumentNullException">Thrown when the source dictionary is null.</exception>
        public OneToManyOrderedEntriesReadOnlyDictionary(IOneToManyOrderedEntriesDictionary<TKey, TValue> source)
        {
            // The null check must come first, because the next line reads Source.Keys and would
            // otherwise fail with a NullReferenceException instead of the documented
            // ArgumentNullException.
            Source = source.ThrowOnNullArgument(nameof(source));
            // The key view is built once and held, so later calls to Keys return the same wrapper
            // instead of building a new one each time.
            Keys = Source.Keys.AsReadOnly();
        }

        /// <summary>
        /// Determines whether the dictionary contains the specified key-value pair.
        /// </summary>
        /// <param name="key">The key to locate in the dictionary.</param>
        /// <param name="value">The value to locate in the dictionary.</param>
        /// <returns>True if the key-value pair is found, otherwise false.</returns>
        public bool Contains(TKey key, TValue value)
        {
            return Source.Contains(key, value);
        }

        /// <summary>
        /// Finds the first key-value pair that matches the specified predicate.
        /// </summary>
        /// <param name="match">The predicate to use for matching key-value pairs.</param>
        /// <param name="result">When this method returns, contains the first key-value pair that matches the predicate; otherwise, the default value for the type.</param>
        /// <returns>True if a matching key-value pair is found, otherwise false.</returns>
        public bool Find(Func<KeyValuePair<TKey, TValue>, bool> match, out KeyValuePair<TKey, TValue> result)
        {
            return Source.Find(match, out result);
        }

        /// <summary>
        /// Finds all key-value pairs that match the specified predicate.
        /// </summary>
        /// <param name="match">The predicate to use for matching key-value pairs.</param>
        /// <returns>A collection of key-value pairs that match the predicate.</returns>
        public IEquatableList<KeyValuePair<TKey, TValue>> FindAll(Func<KeyValuePair<TKey, TValue>, bool> match)
        {
            return Source.FindAll(match);
        }

        /// <summary>
        /// Finds the index of the last key-value pair that matches the specified predicate within a specified range.
        /// </summary>
        /// <param name="startIndex">The starting index to search.</param>
        /// <param name="count">The number of elements to search.</param>
        /// <param name="match">The predicate to use for matching key-value pairs.</param>
        /// <returns>The index of the last key-value pair that matches the predicate, or -1 if no match is found.</returns>
        public int FindLastIndex(int startIndex, int count, Func<KeyValuePair<TKey, TValue>, bool> match)
        {
            return Source.FindLastIndex(startIndex, count, match);
        }

        /// <summary>
        /// Finds the index of the last key-value pair that matches the specified predicate, starting from a specified index.
        /// </summary>
        /// <param name="startIndex">The starting index to search.</param>
        /// <param name="match">The predicate to use for matching key-value pairs.</param>
        /// <returns>The index of the last key-value pair that matches the predicate, or -1 if no match is found.</returns>
        public int FindLastIndex(int startIndex, Func<KeyValuePair<TKey, TValue>, bool> match)
        {
            return Source.FindLastIndex(startIndex, match);
        }
            
        /// <summary>
        /// Finds the index of the last key-value pair that matches the specified predicate in the entire dictionary.
        /// </summary>
        /// <param name="match">The predicate to use for matching key-value pairs.</param>
        /// <returns>The index of the last key-value pair that matches the predicate, or -1 if no match is found.</returns>
        public int FindLastIndex(Func<KeyValuePair<TKey, TValue>, bool> match)
        {
            return Source.FindLastIndex(match);
        }

        /// <summary>
        /// Returns the zero-based index of the first occurrence of a specified key-value pair in the dictionary.
        /// </summary>
        /// <param name="key">The key of the pair to locate.</param>
        /// <param name="value">The value of the pair to locate.</param>
        /// <returns>
        /// The zero-based index of the first occurrence of a specified key-value pair in the dictionary.
        /// If the key-value pair is not found, returns -1.
        /// </returns>
        public int IndexOf(TKey key, TValue value)
        {
            return Source.IndexOf(key, value);
        }

        /// <summary>
        /// Returns the zero-based index of the first occurrence of a specified key-value pair in the dictionary.
        /// </summary>
        /// <param name="pair">The key-value pair to locate.</param>
        /// <returns>
        /// The zero-based index of the first occurrence of a specified key-value pair in the dictionary.
        /// If the key-value pair is not found, returns -1.
        /// </returns>
        public int IndexOf(KeyValuePair<TKey, TValue> pair)
        {
            // The cast picks the IReorderable overload of IndexOf that takes a whole pair, because
            // the source also exposes an IndexOf taking a key and a value separately.
            return ((IReorderable<KeyValuePair<TKey, TValue>>)Source).IndexOf(pair);
        }

        /// <summary>
        /// Returns the zero-based index of the last occurrence of a specified key-value pair in the dictionary.
        /// </summary>
        /// <param name="key">The key of the pair to locate.</param>
        /// <param name="value">The value of the pair to locate.</param>
        /// <returns>
        /// The zero-based index of the last occurrence of a specified key-value pair in the dictionary.
        /// If the key-value pair is not found, returns -1.
        /// </returns>
        public int LastIndexOf(TKey key, TValue value)
        {
            return Source.LastIndexOf(key, value);
        }

        /// <summary>
        /// Returns the zero-based index of the last occurrence of a specified key-value pair, searching backward from a specified index.
        /// </summary>
        /// <param name="key">The key of the pair to locate.</param>
        /// <param name="value">The value of the pair to locate.</param>
        /// <param name="startIndex">The starting index of the backward search.</param>
        /// <returns>
        /// The zero-based index of the last occurrence of a specified key-value pair that starts at the specified index.
        /// If the key-value pair is not found, returns -1.
        /// </returns>
        public int LastIndexOf(TKey key, TValue value, int startIndex)
        {
            return Source.LastIndexOf(key, value, startIndex);
        }

        /// <summary>
        /// Returns the zero-based index of the last occurrence of a specified key-value pair, searching backward from a specified index and containing a specified number of elements.
        /// </summary>
        /// <param name="key">The key of the pair to locate.</param>
        /// <param name="value">The value of the pair to locate.</param>
        /// <param name="startIndex">The starting index of the backward search.</param>
        /// <param name="count">The number of elements to search.</param>
        /// <returns>
        /// The zero-based index of the last occurrence of a specified key-value pair that contains the specified number of elements and ends at the specified index.
        /// If the key-value pair is not found, returns -1.
        /// </returns>
        public int LastIndexOf(TKey key, TValue value, int startIndex, int count)
        {
            return Source.LastIndexOf(key, value, startIndex, count);
        }

        /// <summary>
        /// Searches a range of elements in the dictionary for a key-value pair using the specified comparer and returns the zero-based index of the element.
        /// </summary>
        /// <param name="startIndex">The zero-based starting index of the range to search.</param>
        /// <param name="count">The length of the range to search.</param>
        /// <param name="pair">The key-value pair to search for.</param>
        /// <param name="comparison">The comparer to use when searching for the key-value pair.</param>
        /// <returns>
        /// The zero-based index of the key-value pair in the specified range of the dictionary.
        /// If the key-value pair is not found, returns the bitwise complement of the index where it would be.
        /// </returns>
        public int BinarySearch(int startIndex, int count, KeyValuePair<TKey, TValue> pair, Comparison<KeyValuePair<TKey, TValue>> comparison)
        {
            // The result has the usual binary search meaning: a negative value is the bitwise
            // complement of the insertion point, so ~result gives the index where the pair would
            // go. For example, -3 means it would go at index 2. The range must already be sorted
            // by the same comparison.
            return Source.BinarySearch(startIndex, count, pair, comparison);
        }

        /// <summary>
        /// Searches the entire dictionary for a key-value pair using the specified comparer and returns the zero-based index of the element.
        /// </summary>
        /// <param name="pair">The key-value pair to search for.</param>
        /// <param name="comparison">The comparer to use when searching for the key-value pair.</param>
        /// <returns>
        /// The zero-based index of the key-value pair in the entire dictionary.
        /// If the key-value pair is not found, returns the bitwise complement of the index where it would be.
        /// </returns>
        public int BinarySearch(KeyValuePair<TKey, TValue> pair, Comparison<KeyValuePair<TKey, TValue>> comparison)
        {
            return Source.BinarySearch(pair, comparison);
        }

        /// <summary>
        /// Retrieves a sub-range of the dictionary's key-value pairs starting at the specified index.
        /// </summary>
        /// <param name="startIndex">The starting index of the range.</param>
        /// <param name="count">The number of elements to retrieve.</param>
        /// <returns>A new collection containing the elements in the specified range.</returns>
        public IEquatableList<KeyValuePair<TKey, TValue>> GetRange(int startIndex, int count)
        {
            return Source.GetRange(startIndex, count);
        }

        /// <summary>
        /// Returns the zero-based index of the first occurrence of a value in the dictionary,
        /// within the range of elements that extends from the specified index.
        /// </summary>
        /// <param name="key">The key of the pair to locate.</param>
        /// <param name="value">The value of the pair to locate.</param>
        /// <param name="startIndex">The starting index of the search.</param>
        /// <returns>
        /// The zero-based index of the first occurrence of the specified value within the range of elements
        /// from the start index to the end of the dictionary. Returns -1 if the value is not found.
        /// </returns>
        public int IndexOf(TKey key, TValue value, int startIndex)
        {
            return Source.IndexOf(key, value, startIndex);
        }

        /// <summary>
        /// Returns the zero-based index of the first occurrence of a value in the dictionary,
        /// within the range of elements that start at the specified index and contains the specified number of elements.
        /// </summary>
        /// <param name="key">The key of the pair to locate.</param>
        /// <param name="value">The value of the pair to locate.</param>
        /// <param name="startIndex">The starting index of the search.</param>
        /// <param name="count">The number of elements to search within the range.</param>
        /// <returns>
        /// The zero-based index of the first occurrence of the specified value within the range of elements
        /// starting at the specified index. Returns -1 if the value is not found within the specified range.
        /// </returns>
        public int IndexOf(TKey key, TValue value, int startIndex, int count)
        {
            return Source.IndexOf(key, value, startIndex, count);
        }

        /// <summary>
        /// Creates a subset of this dictionary that includes only the key-value pairs that satisfy the specified predicate.
        /// </summary>
        /// <param name="predicate">A function to test each key-value pair for a condition, including the index of the element.</param>
        /// <returns>
        /// A new dictionary containing the key-value pairs from the original dictionary that satisfy the condition defined by the predicate.
        /// </returns>
        /// <exception cref="OperationCanceledException">Thrown if the operation is canceled.</exception>
        /// <exception cref="OperationTimeoutException">Thrown if the operation times out.</exception>
        /// <exception cref="ArgumentNullException">Thrown if the predicate is null.</exception>
        public IOneToManyOrderedEntriesDictionary<TKey, TValue> Subset(Func<KeyValuePair<TKey, TValue>, int, bool> predicate)
        {
            // The subset comes straight from the source and is a mutable dictionary, so callers
            // get a writable result even through this read-only view.
            return Source.Subset(predicate);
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
            IEquatableList<TValue> valuesLocal;
            // The result is read into a local first and then assigned to the out parameter, so
            // values is set only after the source call returns.
            var hasKey = Source.TryGetValues(key, out valuesLocal);
            values = valuesLocal;
            return hasKey;
        }

        /// <summary>
        /// Creates a copy of the underlying dictionary.
        /// </summary>
        /// <returns>The copied dictionary.</returns>
        public IOneToManyOrderedEntriesDictionary<TKey, TValue> Copy()
        {
            // The copy comes from the source, so it is a mutable dictionary that callers may
            // change without affecting this view.
            return Source.Copy();
        }

        /// <summary>
        /// Returns an enumerator that iterates through the key-value pairs in the dictionary.
        /// </summary>
        /// <returns>An enumerator that can be used to iterate through the key-value pairs in the dictionary.</returns>
        public IEnumerator<KeyValuePair<TKey, TValue>> GetEnumerator()
        {
            // Enumeration is live over the source, so changes made to the source through other
            // references show up here.
            return Source.GetEnumerator();
        }

        /// <summary>
        /// Returns an enumerator that iterates through the key-value pairs in the dictionary.
        /// </summary>
        /// <returns>An enumerator that can be used to iterate through the key-value pairs in the dictionary.</returns>
        IEnumerator IEnumerable.GetEnumerator()
        {
            return Source.GetEnumerator();
        }

        /// <summary>
        /// Both ValueEquals overloads and GetValueHashCode pass straight through, so this view
        /// compares and hashes the same as its source.
        /// </summary>
        public bool ValueEquals(IOneToManyOrderedEntriesDictionary<TKey, TValue> other)
        {
            return Source.ValueEquals(other);
        }

        public bool ValueEquals(IOneToManyOrderedEntriesReadOnlyDictionary<TKey, TValue> other)
        {
            return Source.ValueEquals(other);
        }

        public int GetValueHashCode()
        {
            return Source.GetValueHashCode();
        }
    }
}
