using SolreTra.Tools.Useful.Collections;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Useful.Extensions.Exceptions;
using System.Collections.Generic;
using System.Diagnostics;
namespace SolreTra.Tools.Useful.Collections
{
    /// <summary>
    /// Provides a debugging proxy for an ICollection.
    /// </summary>
    /// <typeparam name="T">The generic type of the decorated collection.</typeparam>
    internal sealed class UsefulICollectionDebugView<T>
    {
        private ICollection<T> collection;

        /// <summary>
        /// Initializes a new instance of the <see cref="UsefulICollectionDebugView{T}"/> class.
        /// </summary>
        public UsefulICollectionDebugView(ICollection<T> collection)
        {
            // A debugger proxy must be given the collection it displays.
            this.collection = collection.ThrowOnNullArgument(nameof(collection));
        }

        /// <summary>
        /// Gets all of the items in the collection.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.RootHidden)]
        public T[] Entries
        {
            get
            {
                // Returns a fresh array, so the debugger view does not hold the live collection's
                // storage.
                return collection.Copy();
            }
        }
    }
}
