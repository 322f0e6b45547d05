/*
 * Gives the debugger a flat array of the dictionary's key/value pairs, rebuilt from its
 * enumeration each time Items is read; RootHidden shows the array's elements directly, without an
 * Items node.
 */
namespace SolreTra.Tools.Useful.Collections
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics;
    using System.Linq;

    internal sealed class OneToManyOrderedEntriesDictionaryDebugView<TKey, TValue>
    {
        private readonly OneToManyOrderedEntriesDictionary<TKey, TValue> dict;

        public OneToManyOrderedEntriesDictionaryDebugView(OneToManyOrderedEntriesDictionary<TKey, TValue> dictionary)
            => this.dict = dictionary ?? throw new ArgumentNullException(nameof(dictionary));

        [DebuggerBrowsable(DebuggerBrowsableState.RootHidden)]
        public KeyValuePair<TKey, TValue>[] Items => this.dict.ToArray();
    }
}
