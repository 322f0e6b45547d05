using SolreTra.Tools.Useful.Common;
using SolreTra.Tools.Useful.Extensions.Exceptions;
using System.Diagnostics;
using System.Linq;
namespace SolreTra.Tools.Useful.Collections
{
    /// <summary>
    /// Provides a debugger view of a read-only ordered collection.
    /// </summary>
    /// <typeparam name="TKey">The key type of the read-only collection.</typeparam>
    internal sealed class ReadOnlyOrderedKeyCollectionDebugView<TKey>
    {
        private ReadOnlyOrderedKeyCollection<TKey> keys;

        /// <summary>
        /// Initializes a new instance of the <see cref="ReadOnlyOrderedKeyCollectionDebugView{T}"/> class.
        /// </summary>
        public ReadOnlyOrderedKeyCollectionDebugView(ReadOnlyOrderedKeyCollection<TKey> keys)
        {
            // A debugger proxy must be given the collection it displays.
            this.keys = keys.ThrowOnNullArgument(nameof(keys));
        }

        /// <summary>
        /// Gets all of the items in the read-only collection.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.RootHidden)]
        public TKey[] Items
        {
            get
            {
                // Snapshot kept in index order, so the debugger shows keys by position.
                return keys.ToArray();
            }
        }
    }
}
