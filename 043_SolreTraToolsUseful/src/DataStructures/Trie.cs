using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Useful.Collections;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Useful.DataStructures
{
    /// <summary>
    /// A class that represents a prefix tree.
    /// </summary>
    /// <typeparam name="TKey">The type of the elements that create the key sequences.</typeparam>
    /// <typeparam name="TValue">The type of the values contained in the trie.</typeparam>
    public class Trie<TKey, TValue> where TValue : IComparable<TValue>
    {
        /// <summary>
        /// The root node for a prefix tree.
        /// </summary>
        private readonly TrieNode<TKey, ValueBox> trie;


        /// <summary>
        /// A lookup table for all nodes of a particular key.
        /// </summary>
        private readonly Dictionary<TKey, LinkedList<TrieNode<TKey, ValueBox>>> suffixSearch;

        /// <summary>
        /// A lookup table for key sequences.
        /// </summary>
        private readonly Dictionary<TValue, TrieNode<TKey, ValueBox>> reconstructionPointers;

        /// <summary>
        /// Construct a trie.
        /// </summary>
        public Trie()
        {
            // The root has no parent and no key; the callbacks let every node in the trie report
            // new nodes and inserted values back to this object.
            this.trie = new TrieNode<TKey, ValueBox>(null, this.NewTrieNodeCallback, this.MatchInsertedCallback);
            this.suffixSearch = new Dictionary<TKey, LinkedList<TrieNode<TKey, ValueBox>>>();
            this.reconstructionPointers = new Dictionary<TValue, TrieNode<TKey, ValueBox>>();
        }

        // Internal method. Update the internal suffixSearch lookup table.
        private void NewTrieNodeCallback(TKey key, TrieNode<TKey, ValueBox> trieNode)
        {
            LinkedList<TrieNode<TKey, ValueBox>> nodes;
            // Each key maps to every node reached by that key, at any depth, so Search can begin a
            // match in the middle of a stored sequence.
            if (this.suffixSearch.TryGetValue(key, out nodes))
            {
                // AddFirst puts the newest nodes first, so search order follows reverse insertion
                // order.
                nodes.AddFirst(trieNode);
            }
            else
            {
                nodes = new LinkedList<TrieNode<TKey, ValueBox>>();
                nodes.AddFirst(trieNode);
                this.suffixSearch.Add(key, nodes);
            }
        }

        // Internal method. Update the key lookup table.
        private void MatchInsertedCallback(ValueBox entry, TrieNode<TKey, ValueBox> trieNode)
        {
            // Only the last node where a value was inserted is kept; adding the same value under a
            // second sequence replaces the earlier one for GetKeySequence.
            this.reconstructionPointers[entry.Value] = trieNode;
        }

        /// <summary>
        /// Adds an entry to the trie.
        /// </summary>
        /// <param name="keySequence">The key associated with the value. Keys are the search items in the Trie object.</param>
        /// <param name="value">The value associated with the key specified.</param>
        public void AddEntry(IEnumerable<TKey> keySequence, TValue value)
        {
            this.trie.Insert(keySequence, new ValueBox(value, this));
        }

        /// <summary>
        /// Find a given entry in the Trie.
        /// </summary>
        /// <param name="keySequence">The key to search.</param>
        /// <param name="levels">
        ///     The number of levels below the node of the key sequence whose values are returned. 
        ///     When zero, the values of the node with the key sequence itself are returned.
        ///     Please note the argument must be a non-negative integer.
        /// </param>
        /// <returns>An IEnumerable containing all values mapped to the given key sequence.</returns>
        public IEnumerable<TValue> Find(IEnumerable<TKey> keySequence, int levels = 0)
        {
            if (levels < 0)
            {
                throw new ArgumentOutOfRangeException("levels", "levels must be non-negative");
            }

            List<TValue> returns = new List<TValue>();

            // Find on the root starts at index 0, so this is an exact match from the start of a
            // stored sequence, plus the chosen number of levels below it.
            foreach (var valueBox in this.trie.Find(keySequence, 0, levels))
            {
                // Inserting at the complement of a miss keeps returns sorted and free of
                // duplicates without a separate sort.
                int index = returns.BinarySearch(valueBox.Value);
                if (index < 0)
                {
                    returns.Insert(~index, valueBox.Value);
                }
            }

            return returns;
        }

        /// <summary>
        /// Searches a the Trie for the given key sequence.
        /// </summary>
        /// <param name="keySequence">The key to search.</param>
        /// <returns>
        ///     A sorted list of the distinct values whose key sequences contain the queried key sequence.
        /// </returns>
        /// <remarks>
        /// Please note this method uses a default projection that maps each key to itself.
        /// </remarks>
        public IEnumerable<TValue> Search(IEnumerable<TKey> keySequence)
        {
            return this.Search(keySequence, key => key);
        }

        /// <summary>
        /// Searches a the Trie for the given key sequence.
        /// </summary>
        /// <param name="keySequence">The key to search.</param>
        /// <param name="projectors">
        /// A set of methods that map query elements to search elements. Please note any query element that is not mapped
        /// by any of the projectors will be returned without regard to its current value.
        /// </param>
        /// <returns>
        ///     A sorted list of the distinct values whose key sequences contain a projection of the queried key sequence.
        /// </returns>
        public IEnumerable<TValue> Search(IEnumerable<TKey> keySequence, params Func<TKey, TKey>[] projectors)
        {
            // With an empty query there is no first element to look up in the suffix table, so
            // nothing is returned.
            if (keySequence.None())
            {
                return Enumerable.Empty<TValue>();
            }

            List<TValue> returns = new List<TValue>();

            // Only the first query element is projected here; the rest are matched inside each
            // node's Search starting at index 1.
            foreach (TKey elem in projectors.Select(projector => projector(keySequence.First())).Distinct())
            {
                LinkedList<TrieNode<TKey, ValueBox>> nodes;
                // Each node under this key already stands for the first query element, so matching
                // continues from the second element.
                if (this.suffixSearch.TryGetValue(elem, out nodes))
                {
                    foreach (TrieNode<TKey, ValueBox> suffix in nodes)
                    {
                        foreach (var valueBox in suffix.Search(keySequence, 1, projectors))
                        {
                            int index = returns.BinarySearch(valueBox.Value);
                            if (index < 0)
                            {
                                returns.Insert(~index, valueBox.Value);
                            }
                        }
                    }
                }
            }
            return returns;
        }

        /// <summary>
        /// Returns the key sequence of a given value.
        /// </summary>
        /// <param name="value">
        /// The value to look up.
        /// Please note this method throws a KeyNotFoundException if the value being searched is not present in the trie.
        /// </param>
        public IEnumerable<TKey> GetKeySequence(TValue value)
        {
            // The indexer throws KeyNotFoundException when the value was never added.
            return this.reconstructionPointers[value].GetKeySequence();
        }

        // Internal class. Boxes up a value for internal lookup. 
        internal class ValueBox : IComparable<ValueBox>, IEquatable<ValueBox>
        {
            private readonly Trie<TKey, TValue> trie;
            private readonly TValue value;

            /// <summary>
            /// Construct a ValueBox.
            /// </summary>
            /// <param name="value">The value passed.</param>
            /// <param name="trie">The trie containing the value.</param>
            public ValueBox(TValue value, Trie<TKey, TValue> trie)
            {
                this.value = value;
                this.trie = trie;
            }

            /// <summary>
            /// The value contained in the node.
            /// </summary>
            public TValue Value
            {
                get { return this.value; }
            }

            /// <summary>
            /// Compare with another box.
            /// </summary>
            public int CompareTo(ValueBox other)
            {
                // Ordering and equality both go through Value only; the owning trie plays no part.
                return this.Value.CompareTo(other.Value);
            }

            /// <summary>
            /// Check if this object is equal to another object.
            /// </summary>
            public override bool Equals(object obj)
            {
                return this.Equals(obj as ValueBox);
            }

            /// <summary>
            /// Check if this ValueBox is equal to another ValueBox.
            /// </summary>
            public bool Equals(ValueBox other)
            {
                return other != null &&
                       EqualityComparer<TValue>.Default.Equals(this.value, other.value);
            }

            /// <summary>
            /// Obtain the object's hashcode.
            /// </summary>
            public override int GetHashCode()
            {
                return -1584136870 + EqualityComparer<TValue>.Default.GetHashCode(this.value);
            }

            /// <summary>
            /// Obtain this object's key sequence.
            /// </summary>
            public IEnumerable<TKey> GetKeySequence()
            {
                // This asks the owning trie, so it returns the sequence last recorded for this
                // value.
                return this.trie.GetKeySequence(this.Value);
            }
        }
    }

    /// <summary>
    /// The basic unit of a prefix tree.
    /// </summary>
    /// <typeparam name="TKey">The key type for a single key in the key sequence</typeparam>
    /// <typeparam name="TValue">The value type for the value at the end of a prefix tree.</typeparam>
    internal class TrieNode<TKey, TValue>
    {
        /// <summary>
        /// A node holds values only if a key sequence ends at it; inner nodes may have none.
        /// </summary>
        private List<TValue> Matches { get; set; }

        /// <summary>
        /// The node's parent. 
        /// </summary>
        public TrieNode<TKey, TValue> Parent { get; private set; }

        /// <summary>
        /// The bidirectional map lets a child find its own key through Reverse, which Key needs.
        /// </summary>
        private BidirectionalDictionary<TKey, TrieNode<TKey, TValue>> Children { get; set; }
        private Action<TKey, TrieNode<TKey, TValue>> NewEntryCallback { get; set; }
        private Action<TValue, TrieNode<TKey, TValue>> MatchInsertedCallback { get; set; }

        /// <summary>
        /// Construct a TrieNode.
        /// </summary>
        /// <param name="parent">The trie's parent node.</param>
        /// <param name="newEntryCallback">An action to be called when a new trie node is constructed.</param>
        /// <param name="matchInsertedCallback">An action to be called when an internal value match is inserted to the trie.</param>
        public TrieNode(TrieNode<TKey, TValue> parent,
                        Action<TKey, TrieNode<TKey, TValue>> newEntryCallback,
                        Action<TValue, TrieNode<TKey, TValue>> matchInsertedCallback)
        {
            this.Parent = parent;
            this.Matches = new List<TValue>();
            this.Children = new BidirectionalDictionary<TKey, TrieNode<TKey, TValue>>(null, null);
            // Null callbacks become no-ops so later calls never need a null check.
            this.NewEntryCallback = newEntryCallback ?? ((k,t) => { });
            this.MatchInsertedCallback = matchInsertedCallback ?? ((v,t) => { });
        }

        /// <summary>
        /// Returns a list of all values mapped to a given key.
        /// </summary>
        public IEnumerable<TValue> GetValues()
        {
            return this.Matches.Wrap();
        }

        /// <summary>
        /// Returns an enumearble of all the node's child nodes.
        /// </summary>
        /// <returns></returns>
        public IEnumerable<TrieNode<TKey, TValue>> GetChildren()
        {
            return this.Children.Forward.Values;
        }

        /// <summary>
        /// Returns all descendants of the node in a recursive descent.
        /// </summary>
        /// <param name="levels">The levels of depth to include in the enumerable's repsonse. The default is int.MaxValue.</param>
        public IEnumerable<TrieNode<TKey, TValue>> GetDepthFirstDescendants(int levels = Int32.MaxValue)
        {
            // Here levels counts levels below this node and must be at least one, since this node
            // itself is never yielded.
            if (levels < 1)
            {
                throw new ArgumentOutOfRangeException("levels", "levels must be greater than 0");
            }

            foreach (var child in this.Children.Forward.Values)
            {
                yield return child;
                // At the last allowed level the child is yielded but its children are not visited.
                if (levels == 1)
                {
                    continue;
                }

                foreach (var descendant in child.GetDepthFirstDescendants(levels - 1))
                {
                    yield return descendant;
                }
            }
        }

        /// <summary>
        /// Returns all descendants of the node at a given level below it.
        /// </summary>
        /// <param name="level">The number of levels decsended before reporting the node.</param>
        public IEnumerable<TrieNode<TKey, TValue>> GetDescendantsAtLevel(int level)
        {
            // level 1 means direct children, level 2 grandchildren, and so on.
            if (level < 1)
            {
                throw new ArgumentOutOfRangeException("level", "level must be greater than 0");
            }

            foreach (var child in this.Children.Forward.Values) {
                if (level == 1)
                {
                    yield return child;
                }
                else
                {
                    foreach (var descendant in child.GetDescendantsAtLevel(level - 1))
                    {
                        yield return descendant;
                    }
                }
            }
        }

        /// <summary>
        /// Insert an entry into the trie.
        /// </summary>
        /// <param name="keySequence">The sequence key of the value to be associated.</param>
        /// <param name="entry">The value to associate to the key.</param>
        public void Insert(IEnumerable<TKey> keySequence, TValue entry)
        {
            // The sequence is copied to an array once, so indexing during the recursion does not
            // re-enumerate it.
            this.Insert(keySequence.ToArray(), 0, entry);
        }

        /// <summary>
        /// Helps to recursively insert an entry into the trie.
        /// </summary>
        /// <param name="keySequence">The sequence key of the value to be associated.</param>
        /// <param name="index">The current index of the key being inserted.</param>
        /// <param name="entry">The value contained by the key sequence to be inserted.</param>
        private void Insert(TKey[] keySequence, int index, TValue entry)
        {
            if (index == keySequence.Length)
            {
                // An empty sequence stores the value on the node this is called on, e.g. the root.
                this.Matches.Add(entry);
                // The callback runs after the value is stored, for every insert, including repeats
                // of the same value.
                this.MatchInsertedCallback(entry, this);
                return;
            }

            TrieNode<TKey, TValue> child;
            if (this.Children.Forward.TryGetValue(keySequence[index], out child))
            {
                child.Insert(keySequence, index + 1, entry);
                return;
            }

            child = new TrieNode<TKey, TValue>(this, this.NewEntryCallback, this.MatchInsertedCallback);
            // The callback runs before the child is linked in; the callback in this file only
            // records the node.
            this.NewEntryCallback(keySequence[index], child);
            this.Children.Forward.Add(keySequence[index], child);
            child.Insert(keySequence, index + 1, entry);
        }

        /// <summary>
        /// Find the nodes under a given key sequence.
        /// </summary>
        /// <param name="keySequence">The sequence of keys to search.</param>
        /// <param name="startIndex">The current index of the search being considered. Terminal clients typically do not need to specify this value.</param>
        /// <param name="skippedLevels">
        ///     The number of levels below the node of the key sequence whose values are returned. 
        ///     When zero, the values of the node with the key sequence itself are returned.
        ///     Please note the argument must be a non-negative integer.
        /// </param>
        public IEnumerable<TValue> Find(IEnumerable<TKey> keySequence, int startIndex = 0, int skippedLevels = 0)
        {
            // Make sure skippedLevels is non-negative
            if (skippedLevels < 0)
            {
                throw new ArgumentOutOfRangeException("skippedLevels", "skippedLevels must be non-negative");
            }

            // Get the node representing the key.
            TrieNode<TKey, TValue> keyNode = this.Find(keySequence.ToArray(), startIndex);

            // Start searching from the key node.
            if (skippedLevels > 0)
            {
                // A nonzero skippedLevels returns only values exactly that many levels down, not
                // those on the key node or in between.
                var descendants = keyNode.GetDescendantsAtLevel(skippedLevels);
                foreach (var descendant in descendants)
                {
                    foreach (var match in descendant.Matches)
                    {
                        yield return match;
                    }
                }
            }
            else
            {
                // Return all matches.
                foreach (var match in keyNode.Matches)
                {
                    yield return match;
                }
            }
        }

        /// <summary>
        /// Find the nodes under a given key sequence.
        /// </summary>
        /// <param name="keySequence">The sequence of keys to search.</param>
        /// <param name="index">The current index of the keySequence parameter being found.</param>
        /// <returns>
        /// The node representing the match in the trie. Please note the keySequence 
        /// may pass the end of prefix in the trie without finding a match. In such cases a trie node is 
        /// returned with no matches. However, it is temporary and not mounted to the trie 
        /// and goes out of scope after the function returns, hence the function is thread safe.
        /// </returns>
        private TrieNode<TKey, TValue> Find(TKey[] keySequence, int index)
        {
            if (index == keySequence.Length)
            {
                return this;
            }
            
            TrieNode<TKey, TValue> child;
            if (this.Children.Forward.TryGetValue(keySequence[index], out child))
            {
                return child.Find(keySequence, index + 1);
            }

            // A miss returns a detached empty node with no parent and no matches, so callers
            // always get a node and yield nothing from it.
            return new TrieNode<TKey, TValue>(null, this.NewEntryCallback, this.MatchInsertedCallback);
        }

        /// <summary>
        /// Search for the given query.
        /// </summary>
        /// <param name="keySequence">
        /// The sequence of keys to search.
        /// </param>
        /// <param name="startIndex">
        /// The current index of the keySequence parameter being found. 
        /// The default is 0 (the start of the sequence). Users will typically not need to
        /// include this parameter in their function call.
        /// </param>
        /// <param name="projectors">
        /// A set of methods that map query elements to search elements. Please note any query element that is not mapped
        /// by any of the projectors will be returned without regard to its current value.
        /// </param>
        /// <returns>
        /// The distinct values associated with the match of the queried key.
        /// </returns>
        public IEnumerable<TValue> Search(IEnumerable<TKey> keySequence, int startIndex = 0, params Func<TKey, TKey>[] projectors)
        {
            // Distinct removes values reached through more than one projection path or stored more
            // than once.
            return this.SearchHelper(keySequence, startIndex, projectors).Distinct();
        }

        /// <summary>
        /// A helper function for the Search function.
        /// This function is helpful because it allows for a recursive decent through the trie.
        /// </summary>
        /// <param name="keySequence">
        /// The sequence of keys to search.
        /// </param>
        /// <param name="index">
        /// The current index of the keySequence parameter being found.
        /// </param>
        /// <param name="projectors">
        /// A set of methods that map query elements to search elements. Please note any query element that is not mapped
        /// by any of the projectors will be returned without regard to its current value.
        /// </param>
        /// <returns>
        /// A set of values associated with the match of the queried key. Please note 
        /// duplicate occurences of a single value within the trie are returned multiple times.
        /// </returns>
        private IEnumerable<TValue> SearchHelper(IEnumerable<TKey> keySequence, int index, Func<TKey, TKey>[] projectors)
        {
            IEnumerable<TrieNode<TKey, TValue>> projectionSubTries = this.FindProjections(keySequence.ToArray(), index, projectors);

            foreach (var projectionSubTrie in projectionSubTries)
            {
                foreach (var value in projectionSubTrie.Aggregate())
                {
                    yield return value;
                }
            }
        }

        /// <summary>
        /// A helper function for the Search function.
        /// This function is helpful because it allows for a recursive decent through the trie.
        /// </summary>
        /// <param name="keySequence">
        /// The sequence of keys to search.
        /// </param>
        /// <param name="index">
        /// The current index of the keySequence parameter being found.
        /// </param>
        /// <param name="projectors">
        /// A set of methods that map query elements to search elements. Please note any query element that is not mapped
        /// by any of the projectors will be returned without regard to its current value.
        /// </param>
        /// <returns>
        /// A subtrie whose root node represents the node that produced the last match under all possible interpretations of the trie.
        /// </returns>
        private IEnumerable<TrieNode<TKey, TValue>> FindProjections(TKey[] keySequence, int index, Func<TKey, TKey>[] projectors)
        {
            if (index == keySequence.Length)
            {
                yield return this;
            }
            else
            {
                // Projections that map to the same key are merged, so the same child is not walked
                // twice.
                var projectedNextKeys = projectors.Select(projector => projector(keySequence[index])).Distinct();

                foreach (TKey key in projectedNextKeys)
                {
                    TrieNode<TKey, TValue> child;
                    // Keys with no matching child end that path; no partial matches are returned.
                    if (this.Children.Forward.TryGetValue(key, out child))
                    {
                        foreach (var farthestProjection in child.FindProjections(keySequence, index + 1, projectors))
                        {
                            yield return farthestProjection;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns an IEnumerable which represents all matches in the trie
        /// </summary>
        public IEnumerable<TValue> Aggregate()
        {
            // Values on a node come before those of its children, so the order is pre-order.
            if (this.Matches.Any())
            {
                foreach (var value in this.Matches)
                {
                    yield return value;
                }
            }

            foreach (var key in this.Children.Forward.Keys)
            {
                foreach (var value in this.Children.Forward[key].Aggregate())
                {
                    yield return value;
                }
            }
        }

        /// <summary>
        /// Returns the last key of the key sequence of the node represented.
        /// </summary>
        public TKey Key
        {
            get
            {
                if (this.Parent == null)
                {
                    return default(TKey);
                }
                
                // The reverse lookup finds the key under which the parent stores this node.
                return this.Parent.Children.Reverse[this];
            }
        }

        private IEnumerable<TKey> GetKeySequenceHelper()
        {
            if (this.Parent == null)
            {
                // The root, and any detached node from a missed Find, contribute no keys.
                return Enumerable.Empty<TKey>();
            }

            // The parent's sequence comes first, so keys run from the root down to this node.
            return this.Parent.GetKeySequenceHelper().Concat(this.Key);
        }

        /// <summary>
        /// Returns the key sequence associated with the current node.
        /// </summary>
        /// <returns></returns>
        public IEnumerable<TKey> GetKeySequence() 
        {
            return this.GetKeySequenceHelper();
        }

        /// <summary>
        /// Outputs the node's key in string format.
        /// </summary>
        public override string ToString()
        {
            // Key is default(TKey) at the root, so this throws there when TKey is a reference
            // type.
            return this.Key.ToString();
        }
    }
}
