namespace SolreTra.Tools.Useful.DataStructures
{
    using System;
    using System.Diagnostics;

    /// <summary>
    /// A name of a DOM node or attribute: a local name in a <see cref="DomNamespace"/>.
    /// </summary>
    [DebuggerDisplay("{" + nameof(ToString) + "(),nq}")]
    public sealed class DomName : IEquatable<DomName>
    {
        /// <summary>
        /// Gets the local name (without prefix).
        /// </summary>
        public string LocalName { get; }

        /// <summary>
        /// Gets the namespace.
        /// </summary>
        public DomNamespace Namespace { get; }

        /// <summary>
        /// Gets a value indicating whether the name is in a namespace other than <see cref="DomNamespace.None"/>.
        /// </summary>
        public bool HasNamespace => this.Namespace != DomNamespace.None;

        internal DomName(DomNamespace domNamespace, string localName)
        {
            this.Namespace = domNamespace;
            this.LocalName = localName;
        }

        /// <summary>
        /// Gets the name of <paramref name="localName"/> without namespace.
        /// </summary>
        public static DomName Get(string localName) => DomNamespace.None.GetName(localName);

        public bool Equals(DomName other) => other is object && this.Namespace == other.Namespace && string.Equals(this.LocalName, other.LocalName, StringComparison.Ordinal);

        public override bool Equals(object obj) => this.Equals(obj as DomName);

        public override int GetHashCode() => (this.Namespace.GetHashCode() * -1521134295) + this.LocalName.GetHashCode();

        public static bool operator ==(DomName a, DomName b) => a is null ? b is null : a.Equals(b);

        public static bool operator !=(DomName a, DomName b) => !(a == b);

        public override string ToString() => this.HasNamespace ? "{" + this.Namespace + "}" + this.LocalName : this.LocalName;
    }
}
