/*
 * Keeps a one-to-one mapping between two value types, so a key can be looked up from its value as
 * easily as a value from its key. Two internal OneToOneDictionary maps hold the pairs, one in each
 * direction, and both are shared by two DictionaryDirection views with their roles swapped. Every
 * write through either view updates both maps, so Forward and Reverse always describe the same set
 * of pairs. The outer class hands counting, adding, clearing, enumeration, copying, equality and
 * hashing to the Forward view. A debugger proxy at the end of the file shows the pairs as a flat
 * array.
 */
namespace SolreTra.Tools.Useful.Collections
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Diagnostics;
    using System.Linq;
    using SolreTra.Tools.Useful.Common;
    using SolreTra.Tools.Useful.Extensions.Exceptions;

    [DebuggerDisplay("Count = {Count}")]
    [DebuggerTypeProxy(typeof(BidirectionalDictionaryDebugView<,>))]
    public class BidirectionalDictionary<TForward, TReverse> : IEnumerable<KeyValuePair<TForward, TReverse>>,
                                                               IShallowCopyable<BidirectionalDictionary<TForward, TReverse>>,
                                                               IValueEquatable<BidirectionalDictionary<TForward, TReverse>>,
                                                               IValueHashable
    {
        // Constructor

        public BidirectionalDictionary(IEqualityComparer<TForward> forwardComparer = null,
                                       IEqualityComparer<TReverse> reverseComparer = null)
        {
            // A null comparer falls back to ValueEquatableEqualityComparer, and the chosen
            // comparer is stored so that Copy can build a dictionary with the same equality rules.
            ForwardComparer = forwardComparer ?? ValueEquatableEqualityComparer<TForward>.Instance;
            ReverseComparer = reverseComparer ?? ValueEquatableEqualityComparer<TReverse>.Instance;

            // Create internal dictionaries
            var forward = new OneToOneDictionary<TForward, TReverse>(ForwardComparer, ReverseComparer);
            // The reverse map swaps the comparers because its keys are the forward values. The
            // same two comparer instances are shared by both maps and both views.
            var reverse = new OneToOneDictionary<TReverse, TForward>(ReverseComparer, ForwardComparer);

            // Create public facing dictionaries
            Forward = new DictionaryDirection<TForward, TReverse>(forward, reverse, ForwardComparer, ReverseComparer);
            // The arguments are swapped against the Forward view, so the Reverse view reads from
            // the reverse map and keeps the forward map as its mirror.
            Reverse = new DictionaryDirection<TReverse, TForward>(reverse, forward, ReverseComparer, ForwardComparer);
        }

        // Properties

        public IEqualityComparer<TForward> ForwardComparer { get; }
        public IEqualityComparer<TReverse> ReverseComparer { get; }

        public DictionaryDirection<TForward, TReverse> Forward { get; private set; }
        public DictionaryDirection<TReverse, TForward> Reverse { get; private set; }

        // Methods

        public void Clear()
        {
            // Clearing through the Forward view empties both internal maps, so Reverse is emptied
            // as well.
            Forward.Clear();
        }

        /// <summary>
        /// One-to-one pairing keeps both maps the same size, so the forward count is also the
        /// reverse count.
        /// </summary>
        public int Count => Forward.Count;

        /// <summary>
        /// Add throws ArgumentException when either the key or the value is already present in the
        /// dictionary.
        /// </summary>
        public void Add(TForward key, TReverse value)
        {
            Forward.Add(key, value);
        }

        public IEnumerator<KeyValuePair<TForward, TReverse>> GetEnumerator()
        {
            return Forward.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return Forward.GetEnumerator();
        }

        /// <summary>
        /// The copy is rebuilt pair by pair through Add with the same comparers, so both of its
        /// internal maps are filled and the checks in Add hold for it too.
        /// </summary>
        public BidirectionalDictionary<TForward, TReverse> Copy()
        {
            var copy = new BidirectionalDictionary<TForward, TReverse>(ForwardComparer, ReverseComparer);
            foreach (var entry in Forward)
                copy.Forward.Add(entry.Key, entry.Value);
            return copy;
        }

        public bool ValueEquals(BidirectionalDictionary<TForward, TReverse> other)
        {
            // Only the forward direction is compared, because the reverse map mirrors it. The cast
            // picks the overload that takes IOneToOneDictionary, and a null other is passed
            // through as null.
            return Forward.ValueEquals((IOneToOneDictionary<TForward, TReverse>)other?.Forward);
        }

        public int GetValueHashCode()
        {
            return Forward.GetValueHashCode();
        }

        public class DictionaryDirection<TKey, TValue> : IOneToOneDictionary<TKey, TValue>
        {
            /// <summary>
            /// Keys collection whose Remove and Clear act on both maps, so removing a key through
            /// Keys cannot leave its value behind in the opposite map.
            /// </summary>
            private class DictionaryDirectionRemovableKeyCollection : RemovableKeyCollection<TKey>
            {
                IOneToOneDictionary<TKey, TValue> Forward { get; }
                IOneToOneDictionary<TValue, TKey> Reverse { get; }

                public override int Count => Forward.Count;

                public override IEqualityComparer<TKey> KeyComparer => Forward.KeyComparer;

                public DictionaryDirectionRemovableKeyCollection(IOneToOneDictionary<TKey, TValue> forward, 
                                                                 IOneToOneDictionary<TValue, TKey> reverse)
                {
                    Forward = forward;
                    Reverse = reverse;
                }

                /// <summary>
                /// The value is looked up before the key is removed, because it can no longer be
                /// found afterwards. For example, with {1→"a"}, Remove(1) drops 1 from forward and
                /// "a" from reverse, then returns true.
                /// </summary>
                public override bool Remove(TKey key)
                {
                    if (Forward.TryGetValue(key, out var value))
                    {
                        Forward.Remove(key);
                        Reverse.Remove(value);
                        return true;
                    }
                    return false;
                }

                public override void Clear()
                {
                    Forward.Clear();
                    Reverse.Clear();
                }

                public override bool Contains(TKey key)
                {
                    return Forward.ContainsKey(key);
                }

                public override IEnumerator<TKey> GetEnumerator()
                {
                    return Forward.Keys.GetEnumerator();
                }
            }
            
            // Fields

            IOneToOneDictionary<TKey, TValue> forward;
            /// <summary>
            /// The forward field is the map this view reads from, and reverse is the opposite map
            /// that every write must keep in step.
            /// </summary>
            IOneToOneDictionary<TValue, TKey> reverse;

            // Properties

            public IEqualityComparer<TKey> KeyComparer { get; }
            public IEqualityComparer<TValue> ValueComparer { get; }

            // Constructor

            internal DictionaryDirection(IOneToOneDictionary<TKey, TValue> forward,
                                         IOneToOneDictionary<TValue, TKey> reverse,
                                         IEqualityComparer<TKey> keyComparer,
                                         IEqualityComparer<TValue> valueComparer)
            {
                this.forward = forward;
                this.reverse = reverse;
                KeyComparer = keyComparer;
                ValueComparer = valueComparer;

                // Keys wraps the same two map instances as this view, so changes made through Keys
                // show up here at once.
                Keys = new DictionaryDirectionRemovableKeyCollection(forward, reverse);
            }

            // Indexers

            public TValue this[TKey key]
            {
                get { return forward[key]; }
                // Example: with {1→a, 2→b}, setting this[1] = b finds b→2 and drops key 2, then
                // finds 1→a and drops value a. The two writes then leave only 1↔b. Both lookups
                // run before the writes, because after the writes the old pairs can no longer be
                // found.
                set
                {
                    if (reverse.TryGetValue(value, out var oldKey))
                        forward.Keys.Remove(oldKey);

                    if (forward.TryGetValue(key, out var oldValue))
                        reverse.Keys.Remove(oldValue);
                    
                    forward[key] = value;
                    reverse[value] = key;
                }
            }

            // Properties

            public RemovableKeyCollection<TKey> Keys { get; }

            public int Count => forward.Count;

            // Methods

            ICollection<TKey> IDictionary<TKey, TValue>.Keys => ((IDictionary<TKey, TValue>)forward).Keys;
            public ICollection<TValue> Values => forward.Values;
            bool ICollection<KeyValuePair<TKey, TValue>>.IsReadOnly => forward.IsReadOnly;

            public void Add(TKey key, TValue value)
            {
                // Both sides are checked before either map is written, so a rejected Add leaves
                // the two maps unchanged.
                if (forward.Keys.Contains(key) || reverse.Keys.Contains(value))
                    throw new ArgumentException("Either the key or the value is already in the dictionary.");

                forward.Add(key, value);
                reverse.Add(value, key);
            }

            /// <summary>
            /// Adds multiple entries to the dictionary in one action. If one entry cannot be added, the entire method fails.
            /// </summary>
            /// <exception cref="ArgumentException">Thrown if a key or value is present in the dictionary or if 
            /// a duplicate key or value is present in the arguments.</exception>
            public void AddRange(params (TKey, TValue)[] pairs)
            {
                pairs.ThrowOnNullArgument(nameof(pairs));

                // The sets are seeded with the current keys and values, using the dictionary's
                // comparers. Each pair is then added to them, so a clash with existing data or
                // among the arguments fails before anything is inserted. For example, (1,a),(2,a)
                // fails on the second a, and nothing is added.
                var keys = new HashSet<TKey>(forward.Keys, KeyComparer);
                var values = new HashSet<TValue>(reverse.Keys, ValueComparer);
                foreach (var pair in pairs)
                {
                    if (!keys.Add(pair.Item1))
                        throw new ArgumentException("An entry with the same key has already been added or will have been added by this method.", nameof(pairs));

                    if (!values.Add(pair.Item2))
                        throw new ArgumentException("An entry with the same value has already been added or will have been added by this method.", nameof(pairs));
                }

                // This runs only after every pair has passed the check, which is what makes the
                // method all-or-nothing.
                foreach (var pair in pairs)
                    Add(pair.Item1, pair.Item2);
            }

            /// <summary>
            /// Adds multiple entries to the dictionary in one action. If one entry cannot be added, the entire method fails.
            /// </summary>
            /// <exception cref="ArgumentException">Thrown if a key or value is present in the dictionary or if 
            /// a duplicate key or value is present in the arguments.</exception>
            public void AddRange(IEnumerable<KeyValuePair<TKey, TValue>> entries)
            {
                entries.ThrowOnNullArgument(nameof(entries));

                var keys = new HashSet<TKey>(forward.Keys, KeyComparer);
                var values = new HashSet<TValue>(reverse.Keys, ValueComparer);
                // Same validation as the tuple overload. The sequence is enumerated once here and
                // again for the inserts, so both passes see the same entries only if enumerating
                // it again gives the same result.
                foreach (var entry in entries)
                {
                    if (!keys.Add(entry.Key))
                        throw new ArgumentException("An entry with the same key has already been added or will have been added by this method.", nameof(entries));

                    if (!values.Add(entry.Value))
                        throw new ArgumentException("An entry with the same value has already been added or will have been added by this method.", nameof(entries));
                }

                foreach (var entry in entries)
                    Add(entry.Key, entry.Value);
            }

            /// <summary>
            /// AsReadOnly, Copy and Subset return whatever the forward map produces. The reverse
            /// map is not passed to them, so they are not wired to this view's reverse map.
            /// </summary>
            public IOneToOneReadOnlyDictionary<TKey, TValue> AsReadOnly()
            {
                return forward.AsReadOnly();
            }

            public void Clear()
            {
                // Both maps are cleared together so that neither keeps pairs the other has
                // dropped.
                forward.Clear();
                reverse.Clear();
            }

            public IOneToOneDictionary<TKey, TValue> Copy()
            {
                return forward.Copy();
            }

            public IEnumerator<KeyValuePair<TKey, TValue>> GetEnumerator()
            {
                return forward.GetEnumerator();
            }

            public int GetValueHashCode()
            {
                return forward.GetValueHashCode();
            }

            public IOneToOneDictionary<TKey, TValue> Subset(params TKey[] keys)
            {
                return forward.Subset(keys);
            }

            public IOneToOneDictionary<TKey, TValue> Subset(Func<TKey, bool> predicate)
            {
                return forward.Subset(predicate);
            }

            public bool TryGetValue(TKey key, out TValue value)
            {
                return forward.TryGetValue(key, out value);
            }

            public bool ValueEquals(IOneToOneDictionary<TKey, TValue> other)
            {
                return forward.ValueEquals(other);
            }

            public bool ValueEquals(IOneToOneReadOnlyDictionary<TKey, TValue> other)
            {
                return forward.ValueEquals(other);
            }

            void ICollection<KeyValuePair<TKey, TValue>>.Add(KeyValuePair<TKey, TValue> item)
            {
                // Adding through the ICollection interface goes through Add, so the duplicate
                // checks still apply.
                Add(item.Key, item.Value);
            }

            bool ICollection<KeyValuePair<TKey, TValue>>.Contains(KeyValuePair<TKey, TValue> item)
            {
                return forward.Contains(item);
            }

            bool IDictionary<TKey, TValue>.ContainsKey(TKey key)
            {
                // The test asks whether the key exists, whatever value it maps to.
                return forward.Keys.Contains(key);
            }

            void ICollection<KeyValuePair<TKey, TValue>>.CopyTo(KeyValuePair<TKey, TValue>[] array, int arrayIndex)
            {
                forward.CopyTo(array, arrayIndex);
            }

            IEnumerator IEnumerable.GetEnumerator()
            {
                return forward.GetEnumerator();
            }

            IEnumerator<KeyValuePair<TKey, TValue>> IEnumerable<KeyValuePair<TKey, TValue>>.GetEnumerator()
            {
                return forward.GetEnumerator();
            }

            /// <summary>
            /// The removal goes through Keys, so the matching entry in the reverse map is removed
            /// too.
            /// </summary>
            bool IDictionary<TKey, TValue>.Remove(TKey key)
            {
                return Keys.Remove(key);
            }

            bool ICollection<KeyValuePair<TKey, TValue>>.Remove(KeyValuePair<TKey, TValue> item)
            {
                // The key is removed only when that exact key-value pair is present. If it is not,
                // the && stops early and nothing is removed.
                return forward.Contains(item) && Keys.Remove(item.Key);
            }
        }
    }

    /// <summary>
    /// Debugger proxy named by DebuggerTypeProxy on the class. It lists the pairs in forward
    /// enumeration order.
    /// </summary>
    internal sealed class BidirectionalDictionaryDebugView<TKey, TValue>
    {
        private readonly BidirectionalDictionary<TKey, TValue> dict;

        public BidirectionalDictionaryDebugView(BidirectionalDictionary<TKey, TValue> dictionary)
        {
            // The proxy needs a dictionary to read from, so a null argument is rejected here.
            dict = dictionary ?? throw new ArgumentNullException(
                                    nameof(dictionary),
                                    $"Parameter '{nameof(dictionary)}' cannot be null.");
        }

        /// <summary>
        /// RootHidden makes the debugger show the array's elements directly under the dictionary,
        /// without an extra Items node.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.RootHidden)]
        public KeyValuePair<TKey, TValue>[] Items => this.dict.ToArray();
    }
}
