using System;
using System.Collections;
using System.Collections.Generic;
using SolreTra.Tools.Useful.Extensions.Exceptions;

namespace SolreTra.Tools.Useful.Collections
{
    /// <summary>
    /// Represents an ordered read-only dictionary that enforces a one-to-one relationship between keys and values.
    /// </summary>
    /// <typeparam name="TKey">The type of the keys.</typeparam>
    /// <typeparam name="TValue">The type of the values.</typeparam>
    public class OneToOneOrderedReadOnlyDictionaryWrapper<TKey, TValue> : IOneToOneOrderedReadOnlyDictionary<TKey, TValue>
    {
        /// <summary>
        /// Gets the underlying source dictionary.
        /// </summary>
        private IOneToOneOrderedDictionary<TKey, TValue> Source { get; }

        /// <summary>
        /// Gets an indexable enumerable of key-value pairs in the read-only dictionary/
        /// </summary>
        public IIndexableEnumerable<KeyValuePair<TKey, TValue>> Items => Source.Items;

        /// <summary>
        /// Gets the number of key-value pairs contained in the dictionary.
        /// </summary>
        public int Count => Source.Count;

        /// <summary>
        /// Gets the collection of keys in the ordered one-to-one dictionary in their order.
        /// </summary>
        public ReadOnlyOrderedKeyCollection<TKey> Keys { get; }

        /// <summary>
        /// Gets the comparer used for comparing keys.
        /// </summary>
        /// <returns>The comparer.</returns>
        public IEqualityComparer<TKey> KeyComparer
        {
            get { return Source.KeyComparer; }
        }

        /// <summary>
        /// Gets the comparer used for comparing values.
        /// </summary>
        /// <returns>The comparer.</returns>
        public IEqualityComparer<TValue> ValueComparer
        {
            get { return Source.ValueComparer; }
        }

        /// <summary>
        /// Gets the value associated with the specified key.
        /// </summary>
        /// <param name="key">The key of the value to get.</param>
        /// <returns>The value associated with the specified key.</returns>
        /// <exception cref="ArgumentException">The <paramref name="key"/> does not exist.</exception>
        public TValue this[TKey key] => Source[key];

        /// <summary>
        /// Initializes a new instance of <see cref="OneToOneOrderedReadOnlyDictionaryWrapper{TKey,TValue}"/>.
        /// </summary>
        /// <param name="source">The source dictionary.</param>
        /// <exception cref="ArgumentNullException">When <paramref name="source"/> is null.</exception>
        public OneToOneOrderedReadOnlyDictionaryWrapper(IOneToOneOrderedDictionary<TKey, TValue> source)
        {
            // The null check must come first, because the next line reads Source.Keys and would
            // otherwise fail with a NullReferenceException instead of the documented
            // ArgumentNullException.
            Source = source.ThrowOnNullArgument(nameof(source));
            // The ordered key view is built once here and then held for the life of the wrapper.
            Keys = Source.Keys.AsReadOnly();
        }

        /// <summary>
        /// Determines whether the dictionary contains the specified key-value pair.
        /// </summary>
        /// <param name="key">The key to check for.</param>
        /// <param name="value">The value to check for.</param>
        /// <returns>True if the key-value pair is found, otherwise false.</returns>
        public bool Contains(TKey key, TValue value)
        {
            return Source.Contains(key, value);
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
            return Source.GetEnumerator();
        }

        /// <summary>
        /// Both ValueEquals overloads and GetValueHashCode pass straight through to the source, so
        /// this view and its source compare and hash the same.
        /// </summary>
        public bool ValueEquals(IOneToOneOrderedReadOnlyDictionary<TKey, TValue> other)
        {
            return Source.ValueEquals(other);
        }

        public bool ValueEquals(IOneToOneOrderedDictionary<TKey, TValue> other)
        {
            return Source.ValueEquals(other);
        }

        public int GetValueHashCode()
        {
            return Source.GetValueHashCode();
        }

        public IOneToOneOrderedDictionary<TKey, TValue> Copy()
        {
            // The copy is built from the unwrapped source, so the result is independent of this
            // view and can be changed.
            return new OneToOneOrderedDictionary<TKey, TValue>(Source);
        }

        public IOneToOneOrderedDictionary<TKey, TValue> Subset(SubsetKeyOrder keyOrder, params TKey[] keys)
        {
            return Source.Subset(keyOrder, keys);
        }

        /// <summary>
        /// The int passed to the predicate is the key's position in the dictionary's order.
        /// </summary>
        public IOneToOneOrderedDictionary<TKey, TValue> Subset(Func<TKey, int, bool> predicate)
        {
            return Source.Subset(predicate);
        }
    }
}
