using System;
using System.Diagnostics;
using System.Linq;

namespace SolreTra.Tools.Useful.Collections
{
    /// <summary>
    /// Debugger helper class for the <see cref="OneToManyOrderedDictionary{TKey, TValue}"/> collection.
    /// </summary>
    /// <typeparam name="TKey">The ordered key type.</typeparam>
    /// <typeparam name="TValue">The unordered value type.</typeparam>
    internal sealed class OneToManyOrderedDictionaryDebugView<TKey, TValue>
    {
        /// <summary>
        /// Holds a reference rather than a copy, so the debugger always shows the dictionary's
        /// current state.
        /// </summary>
        private readonly OneToManyOrderedDictionary<TKey, TValue> dict;

        /// <summary>
        /// Creates a new <see cref="OneToManyOrderedDictionaryDebugView{TKey, TValue}"/> object.
        /// </summary>
        public OneToManyOrderedDictionaryDebugView(OneToManyOrderedDictionary<TKey, TValue> dictionary)
            => dict = dictionary ?? throw new ArgumentNullException("Parameter 'dictionary' cannot be null.", nameof(dictionary));

        /// <summary>
        /// The items in the dictionary.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.RootHidden)]
        public KeyMultiValuePair<TKey, TValue>[] Items
        {
            // A fresh array is built on each read, one entry per key in key order. RootHidden
            // shows these entries directly in place of an Items node.
            get => dict.ToArray();
        }
    }
}
