using System;
using System.Collections;
using System.Collections.Generic;
using SolreTra.Tools.Useful.Extensions.Exceptions;

namespace SolreTra.Tools.Useful.Collections
{
    /// <summary>
    /// Represents a read-only one-to-many dictionary where each key can be associated with multiple values.
    /// This dictionary ensures that the keys are unique while allowing one key to hold multiple associated values.
    /// It provides read-only access to the key-value pairs in the dictionary.
    /// </summary>
    /// <typeparam name="TKey">The type of the keys in the dictionary.</typeparam>
    /// <typeparam name="TValue">The type of the values associated with the keys.</typeparam>
    public class OneToManyReadOnlyDictionaryWrapper<TKey, TValue> : IOneToManyReadOnlyDictionary<TKey, TValue>
    {
        /// <summary>
        /// Gets the underlying source dictionary used to store the key-value pairs.
        /// </summary>
        private IOneToManyDictionary<TKey, TValue> Source { get; }

        /// <summary>
        /// Gets the number of key-value pairs contained in the dictionary.
        /// </summary>
        public int Count => Source.Count;

        /// <summary>
        /// Gets the collection of keys contained in the one-to-many dictionary.
        /// </summary>
        public ReadOnlyKeyCollection<TKey> Keys => Source.Keys;

        /// <summary>
        /// Gets the comparer used for keys in the dictionary.
        /// </summary>
        public IEqualityComparer<TKey> KeyComparer => Source.KeyComparer;

        /// <summary>
        /// Gets the comparer used for values in the dictionary.
        /// </summary>
        public IEqualityComparer<TValue> ValueComparer => Source.ValueComparer;

        /// <summary>
        /// Gets the collection of values associated with the specified key.
        /// </summary>
        /// <param name="key">The key whose values are to be retrieved.</param>
        /// <returns>A collection of values associated with the specified key.</returns>
        /// <exception cref="System.ArgumentNullException">Thrown when the specified key is null.</exception>
        public IEnumerable<TValue> this[TKey key] => Source[key];

        /// <inheritdoc />
        /// <summary>
        /// Initializes a new instance of the <see cref="OneToManyReadOnlyDictionaryWrapper{TKey, TValue}"/> class with the specified source dictionary.
        /// </summary>
        /// <param name="source">The source dictionary to wrap as read-only.</param>
        public OneToManyReadOnlyDictionaryWrapper(IOneToManyDictionary<TKey, TValue> source)
        {
            // This wrapper keeps no cached key view. Keys is read from the source on every access.
            Source = source.ThrowOnNullArgument(nameof(source));
        }

        /// <summary>
        /// Determines whether the dictionary contains the specified key-value pair.
        /// </summary>
        /// <param name="key">The key to search for.</param>
        /// <param name="value">The value to search for.</param>
        /// <returns>True if the key-value pair is found, otherwise false.</returns>
        public bool Contains(TKey key, TValue value)
        {
            return Source.Contains(key, value);
        }

        /// <summary>
        /// Attempts to get the values associated with the specified key.
        /// </summary>
        /// <param name="key">The key whose values are to be retrieved.</param>
        /// <param name="value">The collection of values associated with the specified key.</param>
        /// <returns>True if the key exists in the dictionary, otherwise false.</returns>
        public bool TryGetValues(TKey key, out IEquatableSet<TValue> value)
        {
            // For each key the values come back as a set, so this dictionary holds no duplicate
            // values under one key.
            return Source.TryGetValues(key, out value);
        }

        /// <summary>
        /// Returns an enumerator that iterates through the key-multi-value pairs in the read-only dictionary.
        /// </summary>
        /// <returns>An enumerator that can be used to iterate through the dictionary.</returns>
        public IEnumerator<KeyMultiValuePair<TKey, TValue>> GetEnumerator()
        {
            return Source.GetEnumerator();
        }

        /// <summary>
        /// Returns an enumerator that iterates through the key-multi-value pairs in the read-only dictionary.
        /// </summary>
        /// <returns>An enumerator that can be used to iterate through the dictionary.</returns>
        IEnumerator IEnumerable.GetEnumerator()
        {
            return Source.GetEnumerator();
        }

        /// <summary>
        /// Determines whether the one-to-many dictionary is value-equal to another instance of <see cref="SolreTra.Tools.Useful.Collections.IOneToManyReadOnlyDictionary{TKey, TValue}" />.
        /// </summary>
        /// <param name="other">The one-to-many dictionary to compare to.</param>
        /// <returns>True if both dictionaries are value-equal, otherwise false.</returns>
        public bool ValueEquals(IOneToManyReadOnlyDictionary<TKey, TValue> other)
        {
            return Source.ValueEquals(other);
        }

        /// <summary>
        /// Determines whether the one-to-many dictionary is value-equal to the specified <see cref="IOneToManyDictionary{TKey,TValue}"/> instance.
        /// </summary>
        /// <param name="other">The one-to-many dictionary to compare to.</param>
        /// <returns>True if both dictionaries are value-equal; otherwise false.</returns>
        public bool ValueEquals(IOneToManyDictionary<TKey, TValue> other)
        {
            return Source.ValueEquals(other);
        }

        /// <summary>
        /// Gets a hash code of the values in the one-to-many dictionary.
        /// </summary>
        /// <returns>A value hash code.</returns>
        public int GetValueHashCode()
        {
            return Source.GetValueHashCode();
        }

        /// <summary>
        /// Creates a copy of the one-to-many dictionary.
        /// </summary>
        /// <returns>The copied dictionary.</returns>
        public IOneToManyDictionary<TKey, TValue> Copy()
        {
            // The copy is built from the unwrapped source, so it is independent of this view and
            // can be changed.
            return new OneToManyDictionary<TKey, TValue>(Source);
        }

        /// <summary>
        /// Gets a subset of the one-to-many dictionary based on the specified keys.
        /// </summary>
        /// <param name="keys">The keys to include in an enumerable form.</param>
        /// <returns>The subset.</returns>
        public IOneToManyDictionary<TKey, TValue> Subset(params TKey[] keys)
        {
            // The subset comes from the source and is mutable. Whether missing keys are skipped or
            // rejected is decided by the source.
            return Source.Subset(keys);
        }

        /// <summary>
        /// Gets a subset of the one-to-many dictionary based on the specified predicate.
        /// </summary>
        /// <param name="predicate">The predicate to use to determine which keys to include.</param>
        /// <returns>The subset.</returns>
        public IOneToManyDictionary<TKey, TValue> Subset(Func<TKey, bool> predicate)
        {
            return Source.Subset(predicate);
        }
    }
}
