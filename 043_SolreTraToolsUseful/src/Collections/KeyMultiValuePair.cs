using SolreTra.Tools.Useful.Common;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Useful.Extensions.Exceptions;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Text;

namespace SolreTra.Tools.Useful.Collections
{
    /// <summary>
    /// A data structue representing a <see cref="TKey"/> mapped to a collection of <see cref="TValue"/>s.
    /// </summary>
    [Serializable]
    [DebuggerDisplay("{ToString()}")]
    [DebuggerTypeProxy(typeof(KeyMultiValuePairDebugView<,>))]
    public struct KeyMultiValuePair<TKey, TValue> : IEquatable<KeyMultiValuePair<TKey, TValue>>
    {
        private readonly TKey key;
        /// <summary>
        /// Null only in a default-constructed instance, because every constructor rejects a null
        /// source; Values treats that case as empty.
        /// </summary>
        private readonly TValue[] values;

        /// <summary>
        /// The key to which the values are mapped.
        /// </summary>
        public readonly TKey Key
        {
            get
            {
                return key;
            }
        }

        /// <summary>
        /// The values of this object.
        /// </summary>
        public IIndexableEnumerable<TValue> Values
        {
            get
            {
                // This keeps default(KeyMultiValuePair) usable: it enumerates as empty and equals,
                // and hashes like, a pair with the default key and no values.
                return values?.WrapWithIndexing()
                    ?? IndexableEnumerable.Empty<TValue>();
            }
        }

        /// <summary>
        /// Creates a new instance of <see cref="KeyMultiValuePair{TKey, TValue}"/>.
        /// </summary>
        /// <param name="key">
        /// The key to which the values are mapped.
        /// </param>
        /// <param name="values">
        /// The values of this object.
        /// </param>
        public KeyMultiValuePair(TKey key, IEnumerable<TValue> values)
        {
            values.ThrowOnNullArgument(nameof(values));

            this.key = key;
            // ToArray copies the input and enumerates a lazy sequence once, so later changes to
            // the caller's collection never reach this pair.
            this.values = values.ToArray();
        }

        /// <summary>
        /// Creates a new instance of <see cref="KeyMultiValuePair{TKey, TValue}"/>.
        /// </summary>
        /// <param name="key">
        /// The key to which the values are mapped.
        /// </param>
        /// <param name="values">
        /// The values of this object.
        /// </param>
        public KeyMultiValuePair(TKey key, params TValue[] values)
        {
            values.ThrowOnNullArgument(nameof(values));

            this.key = key;
            // A params array can be the caller's own array, so it is copied rather than stored.
            this.values = values.ToArray();
        }

        /// <summary>
        /// Creates a new instance of <see cref="KeyMultiValuePair{TKey, TValue}"/>.
        /// </summary>
        /// <param name="kvp">
        /// The key/value pair holding the key and the values of this object.
        /// </param>
        public KeyMultiValuePair(KeyValuePair<TKey, IEnumerable<TValue>> kvp)
        {
            // KeyValuePair is a struct and cannot be null itself, so only its Value is checked; a
            // null Key is allowed.
            kvp.Value.ThrowOnNull(() => new ArgumentException("The given key/value pair has a null value.", nameof(kvp)));

            key = kvp.Key;
            values = kvp.Value.ToArray();
        }

        /// <summary>
        /// Returns <see cref="String"/> representation of this structure.
        /// </summary>
        public override string ToString()
        {
            StringBuilder sb = new StringBuilder();

            sb.Append('[');

            // A null key writes nothing, e.g. key null with values 1, 2 gives "[, [1, 2]]"; key 5
            // gives "[5, [1, 2]]".
            if (!(Key is null))
            {
                sb.Append(Key.ToString());
            }

            sb.Append(", [");

            // Set until the first value is written, so the separator goes only between values and
            // never before the first.
            bool appendTemp = true;
            foreach (TValue value in Values)
            {
                if (appendTemp)
                {
                    // Null values show as empty text between separators.
                    sb.Append(value?.ToString());
                    appendTemp = false;
                }
                else
                {
                    sb.Append(", ");
                    sb.Append(value?.ToString());
                }
            }

            sb.Append("]]");

            return sb.ToString();
        }

        /// <summary>
        /// Compares the given <see cref="Object"/> for equality.
        /// </summary>
        /// <param name="obj">
        /// The <see cref="Object"/> to compare.
        /// </param>
        public override bool Equals(Object obj)
        {
            if (obj is KeyMultiValuePair<TKey, TValue> kmvp)
            {
                return Equals(kmvp);
            }

            return false;
        }

        /// <summary>
        /// Compares the <see cref="{KeyMultiValuePair{TKey, TValue}"/> for equality.
        /// </summary>
        /// <param name="other">
        /// The <see cref="KeyMultiValuePair{TKey, TValue}"/> to compare.
        /// </param>
        public bool Equals(KeyMultiValuePair<TKey, TValue> other)
        {
            return ValueEquatableEqualityComparer<TKey>.Instance.Equals(Key, other.Key)
                && Values.SequenceValueEqual(other.Values);
        }

        /// <summary>
        /// Computes the hash code of this object.
        /// </summary>
        public override int GetHashCode()
        {
            // Hash arithmetic is expected to overflow and wrap; in a checked context these
            // multiplications would throw OverflowException.
            int hash = -933998265;

            hash = hash * -1521134295 + ValueEquatableEqualityComparer<TKey>.Instance.GetHashCode(Key);

            // Values are folded in order, so the same values in another order usually hash
            // differently.
            foreach (TValue value in Values)
            {
                // Uses the same comparer family as Equals, so pairs that compare equal also hash
                // alike.
                hash = hash * -1521134295 + ValueEquatableEqualityComparer<TValue>.Instance.GetHashCode(value);
            }

            return hash;
        }

        /// <summary>
        /// Tests for equality.
        /// </summary>
        public static bool operator ==(KeyMultiValuePair<TKey, TValue> pair1, KeyMultiValuePair<TKey, TValue> pair2)
        {
            return pair1.Equals(pair2);
        }

        /// <summary>
        /// Tests for non-equality.
        /// </summary>
        public static bool operator !=(KeyMultiValuePair<TKey, TValue> pair1, KeyMultiValuePair<TKey, TValue> pair2)
        {
            // Defined through == so the two operators can never disagree.
            return !(pair1 == pair2);
        }

        /// <summary>
        /// Converts this object to a <see cref="KeyValuePair{TKey, TValue}"/> instance.
        /// </summary>
        public KeyValuePair<TKey, IEnumerable<TValue>> ToKeyValuePair()
        {
            return new KeyValuePair<TKey, IEnumerable<TValue>>(Key, Values);
        }

        /// <summary>
        /// Implicitly converts <see cref="KeyMultiValuePair{TKey, TValue}"/> instance to a <see cref="KeyValuePair{TKey, TValue}"/> instance.
        /// </summary>
        public static implicit operator KeyValuePair<TKey, IEnumerable<TValue>>(KeyMultiValuePair<TKey, TValue> kmvp)
        {
            return kmvp.ToKeyValuePair();
        }

        /// <summary>
        /// Implicitly converts <see cref="KeyValuePair{TKey, TValue}"/> instance to a <see cref="KeyMultiValuePair{TKey, TValue}"/> instance.
        /// </summary>
        public static implicit operator KeyMultiValuePair<TKey, TValue>(KeyValuePair<TKey, IEnumerable<TValue>> kvp)
        {
            // Goes through the sequence constructor, so a null Value is rejected there and the
            // values are copied.
            return new KeyMultiValuePair<TKey, TValue>(kvp.Key, kvp.Value);
        }

        /// <summary>
        /// Implicitly converts <see cref="KeyMultiValuePair{TKey, TValue}"/> instance to a <see cref="KeyValuePair{TKey, List{TValue}}"/> instance.
        /// </summary>
        public static implicit operator KeyValuePair<TKey, List<TValue>>(KeyMultiValuePair<TKey, TValue> kmvp)
        {
            // ToList builds a new list, so changes to the returned list do not affect this pair.
            return new KeyValuePair<TKey, List<TValue>>(kmvp.Key, kmvp.Values.ToList());
        }

        /// <summary>
        /// Implicitly converts <see cref="KeyValuePair{TKey, List{TValue}}"/> instance to a <see cref="KeyMultiValuePair{TKey, TValue}"/> instance.
        /// </summary>
        public static implicit operator KeyMultiValuePair<TKey, TValue>(KeyValuePair<TKey, List<TValue>> kvp)
        {
            // A List binds to the IEnumerable constructor, which copies it, so later list changes
            // are not seen here.
            return new KeyMultiValuePair<TKey, TValue>(kvp.Key, kvp.Value);
        }
    }
}
