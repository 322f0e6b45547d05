/*
 * Debugger view of a KeyMultiValuePair. It shows the key, and with RootHidden it lists the values,
 * copied into an array, directly as children.
 */
namespace SolreTra.Tools.Useful.Collections
{
    using System.Diagnostics;
    using System.Linq;

    internal sealed class KeyMultiValuePairDebugView<TKey, TValue>
    {
        private readonly KeyMultiValuePair<TKey, TValue> pair;

        public KeyMultiValuePairDebugView(KeyMultiValuePair<TKey, TValue> pair)
        {
            this.pair = pair;
        }

        public TKey Key => this.pair.Key;

        [DebuggerBrowsable(DebuggerBrowsableState.RootHidden)]
        public TValue[] Values => this.pair.Values.ToArray();
    }
}
