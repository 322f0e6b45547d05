using SolreTra.Tools.Useful.Common;
using SolreTra.Tools.Useful.Extensions.Exceptions;
using System.Diagnostics;
using System.Linq;
namespace SolreTra.Tools.Useful.Collections
{
    /// <summary>
    /// Provides a debugger view of a read-only collection of keys.
    /// </summary>
    /// <typeparam name="TKey">The type of the items in the read-only collection.</typeparam>
    internal sealed class ReadOnlyKeyCollectionDebugView<TKey>
    {
        private ReadOnlyKeyCollection<TKey> keys;

        /// <summary>
        /// Initializes a new instance of the <see cref="ReadOnlyKeyCollectionDebugView{TKey}"/> class.
        /// </summary>
        public ReadOnlyKeyCollectionDebugView(ReadOnlyKeyCollection<TKey> keys)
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
                // Snapshot of the keys in enumeration order, for display only.
                return keys.ToArray();
            }
        }
    }
}
