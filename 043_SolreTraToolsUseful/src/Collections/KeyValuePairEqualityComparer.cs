/*
 * Equality comparer for key value pairs. Two pairs are equal when both their keys and their values
 * match under the given comparers, which fall back to EqualityComparer.Default when null.
 */
namespace SolreTra.Tools.Useful.Collections
{
    using System.Collections.Generic;

    /// <summary>
    /// Compares key value pairs with a key comparer and a value comparer.
    /// </summary>
    public class KeyValuePairEqualityComparer<TKey, TValue> : IEqualityComparer<KeyValuePair<TKey, TValue>>
    {
        private IEqualityComparer<TKey> KeyComparer { get; }

        private IEqualityComparer<TValue> ValueComparer { get; }

        public KeyValuePairEqualityComparer(IEqualityComparer<TKey> keyComparer, IEqualityComparer<TValue> valueComparer)
        {
            KeyComparer = keyComparer ?? EqualityComparer<TKey>.Default;
            ValueComparer = valueComparer ?? EqualityComparer<TValue>.Default;
        }

        public bool Equals(KeyValuePair<TKey, TValue> x, KeyValuePair<TKey, TValue> y)
            => KeyComparer.Equals(x.Key, y.Key) && ValueComparer.Equals(x.Value, y.Value);

        /// <summary>
        /// Equal pairs get equal hashes, because each part comes from the same comparer that Equals
        /// uses.
        /// </summary>
        public int GetHashCode(KeyValuePair<TKey, TValue> obj)
            => (KeyComparer.GetHashCode(obj.Key) * -1521134295) + ValueComparer.GetHashCode(obj.Value);
    }
}
