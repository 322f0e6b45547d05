namespace SolreTra.Tools.Useful.DataStructures
{
    using System;
    using System.Collections.Concurrent;
    using System.Diagnostics;

    /// <summary>
    /// An XML namespace of the DOM. There is one instance per namespace URI, so instances compare by reference.
    /// </summary>
    [DebuggerDisplay("{" + nameof(Name) + "}")]
    public sealed class DomNamespace
    {
        private static readonly ConcurrentDictionary<string, DomNamespace> Namespaces = new ConcurrentDictionary<string, DomNamespace>(StringComparer.Ordinal);

        private readonly ConcurrentDictionary<string, DomName> names = new ConcurrentDictionary<string, DomName>(StringComparer.Ordinal);

        /// <summary>
        /// The empty namespace: a name in it has no namespace.
        /// </summary>
        public static readonly DomNamespace None = new DomNamespace(string.Empty);

        /// <summary>
        /// Stands for the namespace of the parent node, whatever that is.
        /// </summary>
        public static readonly DomNamespace Inherit = new DomNamespace(null);

        /// <summary>
        /// Gets the namespace URI (empty for <see cref="None"/>, null for <see cref="Inherit"/>).
        /// </summary>
        public string Name { get; }

        private DomNamespace(string name)
        {
            this.Name = name;
        }

        /// <summary>
        /// Gets the namespace of the URI; the empty URI gives <see cref="None"/>.
        /// </summary>
        public static DomNamespace Get(string uri)
        {
            if (uri == null)
            {
                throw new ArgumentNullException(nameof(uri));
            }

            return uri.Length == 0 ? None : Namespaces.GetOrAdd(uri, u => new DomNamespace(u));
        }

        /// <summary>
        /// Gets the name of <paramref name="localName"/> in this namespace.
        /// </summary>
        public DomName GetName(string localName)
        {
            if (localName == null)
            {
                throw new ArgumentNullException(nameof(localName));
            }

            return this.names.GetOrAdd(localName, l => new DomName(this, l));
        }

        public static DomName operator +(DomNamespace domNamespace, string localName) => domNamespace.GetName(localName);

        public override string ToString() => this.Name ?? "(inherit)";
    }
}
