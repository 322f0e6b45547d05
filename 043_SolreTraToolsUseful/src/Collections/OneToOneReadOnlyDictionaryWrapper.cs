using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using SolreTra.Tools.Useful.Extensions.Exceptions;

namespace SolreTra.Tools.Useful.Collections
{
    /// <summary>
    /// Represents a read-only one-to-one dictionary that enforces a one-to-one relationship between keys and values.
    /// </summary>
    /// <typeparam name="TKey">The type of the keys in the dictionary.</typeparam>
    /// <typeparam name="TValue">The type of the values in the dictionary.</typeparam>
    public class OneToOneReadOnlyDictionaryWrapper<TKey, TValue> : IOneToOneReadOnlyDictionary<TKey, TValue>
    {
        /// <summary>
        /// Gets the underlying source dictionary.
        /// </summary>
        [DebuggerHidden]
        private IOneToOneDictionary<TKey, TValue> Source { get; }

        /// <summary>
        /// Gets the collection of keys in the one-to-one dictionary.
        /// </summary>
        public ReadOnlyKeyCollection<TKey> Keys { get; }

        /// <summary>
        /// Gets the comparer used to compare keys in the dictionary.
        /// </summary>
        public IEqualityComparer<TKey> KeyComparer => Source.KeyComparer;

        /// <summary>
        /// Gets the comparer used to compare values in the dictionary.
        /// </summary>
        public IEqualityComparer<TValue> ValueComparer => Source.ValueComparer;

        /// <summary>
        /// Gets the value associated with the specified key.
        /// </summary>
        /// <param name="key">The key to look up.</param>
        /// <returns>The value associated with the specified key.</returns>
        public TValue this[TKey key] => Source[key];

        /// <summary>
        /// Gets the number of key-value pairs contained in the one-to-one dictionary.
        /// </summary>
        public int Count => Source.Count;

        /// <summary>
        /// Initializes a new instance of <see cref="OneToOneReadOnlyDictionaryWrapper{TKey,TValue}"/>.
        /// </summary>
        /// <param name="source">The source dictionary to wrap as read-only.</param>
        /// <exception cref="ArgumentNullException">When <paramref name="source"/> is null.</exception>
        public OneToOneReadOnlyDictionaryWrapper(IOneToOneDictionary<TKey, TValue> source)
        {
            // The null check must come first, because the next line reads Source.Keys and would
            // otherwise fail with a NullReferenceException instead of the documented
            // ArgumentNullException.
            Source = source.ThrowOnNullArgument(nameof(source));
            // The key view is built once and held, so every read of Keys returns the same wrapper.
            Keys = Source.Keys.AsReadOnly();
        }

        /// <summary>
        /// Gets the value associated with the specified key, if found.
        /// </summary>
        /// <param name="key">The key to check for.</param>
        /// <param name="value">The value associated with the key.</param>
        /// <returns>True if the key exists, otherwise false.</returns>
        /// <exception cref="ArgumentNullException">The <paramref name="key"/> is null.</exception>
        public bool TryGetValue(TKey key, out TValue value)
        {
            return Source.TryGetValue(key, out value);
        }

        /// <summary>
        /// Returns an enumerator that iterates through the key-value pairs in the read-only dictionary.
        /// </summary>
        /// <returns>An enumerator that can be used to iterate through the dictionary.</returns>
        public IEnumerator<KeyValuePair<TKey, TValue>> GetEnumerator()
        {
            return Source.GetEnumerator();
        }

        /// <summary>
        /// Returns an enumerator that iterates through the key-value pairs in the read-only dictionary.
        /// </summary>
        /// <returns>An enumerator that can be used to iterate through the dictionary.</returns>
        IEnumerator IEnumerable.GetEnumerator()
        {
            // This forwards to the generic enumerator, so both enumeration paths behave the same.
            return GetEnumerator();
        }

        /// <summary>
        /// Gets a hash code of the values in the one-to-one dictionary.
        /// </summary>
        /// <returns>A value hash code.</returns>
        public int GetValueHashCode()
        {
            return Source.GetValueHashCode();
        }

        /// <summary>
        /// Determines whether the one-to-one dictionary is value-equal to the specified <see cref="IOneToOneDictionary{TKey,TValue}"/> instance.
        /// </summary>
        /// <param name="other">The one-to-one dictionary to compare to.</param>
        /// <returns>True if both dictionaries are value-equal; otherwise false.</returns>
        public bool ValueEquals(IOneToOneDictionary<TKey, TValue> other)
        {
            return Source.ValueEquals(other);
        }

        /// <summary>
        /// Determines whether the one-to-one dictionary is value-equal to another instance of <see cref="SolreTra.Tools.Useful.Collections.IOneToOneReadOnlyDictionary{TKey, TValue}" />.
        /// </summary>
        /// <param name="other">The one-to-one dictionary to compare to.</param>
        /// <returns>True if both dictionaries are value-equal, otherwise false.</returns>
        public bool ValueEquals(IOneToOneReadOnlyDictionary<TKey, TValue> other)
        {
            return Source.ValueEquals(other);
        }

        /// <summary>
        /// Creates a copy of the one-to-one dictionary.
        /// </summary>
        /// <returns>The copied dictionary.</returns>
        public IOneToOneDictionary<TKey, TValue> Copy()
        {
            // The copy is built from the unwrapped source and is independent of this view.
            return new OneToOneDictionary<TKey, TValue>(Source);
        }

        /// <summary>
        /// Gets a subset of the one-to-one dictionary based on the specified keys.
        /// </summary>
        /// <param name="keys">The keys to include in a params enumerable form.</param>
        /// <returns>The subset.</returns>
        public IOneToOneDictionary<TKey, TValue> Subset(params TKey[] keys)
        {
            // The subset comes from the source and is returned as a mutable one-to-one dictionary.
            return Source.Subset(keys);
        }

        /// <summary>
        /// Gets a subset of the one-to-one dictionary based on the specified predicate.
        /// </summary>
        /// <param name="predicate">The predicate to use to determine which keys to include.</param>
        /// <returns>The subset.</returns>
        public IOneToOneDictionary<TKey, TValue> Subset(Func<TKey, bool> predicate)
        {
            return Source.Subset(predicate);
        }
    }
}
