using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
namespace SolreTra.Tools.Useful.Collections
{
    /// <summary>
    /// Provides a debug view of an ordered one to one dictionary.
    /// </summary>
    /// <typeparam name="K">The dictionaries key type.</typeparam>
    /// <typeparam name="V">The dictionaries value type.</typeparam>
    internal sealed class OneToOneOrderedDictionaryDebugView<K, V>
    {
        private readonly OneToOneOrderedDictionary<K, V> dict;

        /// <summary>
        /// Initializes a new instance of the <see cref="OneToOneOrderedDictionaryDebugView{K, V}"/> class.
        /// </summary>
        public OneToOneOrderedDictionaryDebugView(OneToOneOrderedDictionary<K, V> dictionary)
        {
            // A debugger proxy must be given the dictionary it displays.
            dict = dictionary ?? throw new System.ArgumentNullException(nameof(dictionary), "Parameter 'dictionary' cannot be null.");
        }

        /// <summary>
        /// Gets all of the items in the dictionary.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.RootHidden)]
        public KeyValuePair<K, V>[] Items
        {
            get
            {
                // Builds a snapshot in key order through the dictionary's enumerator, so the
                // debugger shows pairs in index order.
                return dict.ToArray();
            }
        }
    }
}
