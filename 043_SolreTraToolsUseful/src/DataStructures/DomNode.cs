namespace SolreTra.Tools.Useful.DataStructures
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics;
    using System.Linq;

    /// <summary>
    /// A node (element) of the DOM tree: a name, attributes, and either text or child nodes.
    /// </summary>
    [DebuggerDisplay("{" + nameof(DomName) + "}")]
    public class DomNode : IEquatable<DomNode>
    {
        /// <summary>
        /// Gets the name as given, whose namespace may be <see cref="DomNamespace.Inherit"/>.
        /// </summary>
        public DomName DomName { get; }

        /// <summary>
        /// Gets the local name.
        /// </summary>
        public string Name => this.DomName.LocalName;

        /// <summary>
        /// Gets the namespace, with <see cref="DomNamespace.Inherit"/> resolved through the parents.
        /// </summary>
        public DomNamespace EffectiveNamespace => this.DomName.Namespace != DomNamespace.Inherit
            ? this.DomName.Namespace
            : this.Parent?.EffectiveNamespace ?? DomNamespace.None;

        /// <summary>
        /// Gets the name in its effective namespace.
        /// </summary>
        public DomName EffectiveDomName => this.EffectiveNamespace.GetName(this.Name);

        /// <summary>
        /// Gets the attributes.
        /// </summary>
        public DomNodeAttributesCollection Attributes { get; }

        /// <summary>
        /// Gets the content: text or child nodes.
        /// </summary>
        public DomNodeContent Content { get; }

        /// <summary>
        /// Gets the parent node; set when the node is added to a parent's content.
        /// </summary>
        public DomNode Parent { get; internal set; }

        public DomNode(DomName name)
            : this(name, Enumerable.Empty<KeyValuePair<DomName, string>>())
        {
        }

        public DomNode(DomName name, IEnumerable<KeyValuePair<DomName, string>> attributes)
        {
            this.DomName = name ?? throw new ArgumentNullException(nameof(name));
            this.Attributes = new DomNodeAttributesCollection(attributes ?? throw new ArgumentNullException(nameof(attributes)));
            this.Content = new DomNodeContent(this);
        }

        /// <summary>
        /// A node with child nodes; each child must have no parent yet.
        /// </summary>
        public DomNode(DomName name, IEnumerable<KeyValuePair<DomName, string>> attributes, IEnumerable<DomNode> children)
            : this(name, attributes)
        {
            foreach (var child in children)
            {
                this.Content.Add(child);
            }
        }

        /// <summary>
        /// A node with text.
        /// </summary>
        public DomNode(DomName name, IEnumerable<KeyValuePair<DomName, string>> attributes, string text)
            : this(name, attributes)
        {
            this.Content.Text = text;
        }

        /// <summary>
        /// A deep copy of <paramref name="source"/> without parent. With
        /// <see cref="DomNodeCopyOptions.PreserveNamespaces"/> the copy takes the effective namespace the
        /// source has in its tree; with <see cref="DomNodeCopyOptions.PreserveInheritance"/> it keeps the name as given.
        /// </summary>
        public DomNode(DomNode source, DomNodeCopyOptions options = DomNodeCopyOptions.PreserveNamespaces)
            : this(options == DomNodeCopyOptions.PreserveNamespaces ? source.EffectiveDomName : source.DomName, source.Attributes)
        {
            if (source.Content.Count == 0)
            {
                this.Content.Text = source.Content.Text;
            }

            foreach (var child in source.Content)
            {
                this.Content.Add(new DomNode(child, DomNodeCopyOptions.PreserveInheritance));
            }
        }

        public override bool Equals(object obj) => obj is DomNode node && this.Equals(node);

        public bool Equals(DomNode other) => this.Equals(other, DomNodeComparison.EffectiveNamespaces);

        /// <summary>
        /// Compares name, attributes and content; the namespaces compared are chosen by <paramref name="comparisonType"/>.
        /// </summary>
        public bool Equals(DomNode other, DomNodeComparison comparisonType)
        {
            if (ReferenceEquals(this, other))
            {
                return true;
            }

            if (other is null)
            {
                return false;
            }

            var sameName = comparisonType == DomNodeComparison.ExactNamespaces
                ? this.DomName.Equals(other.DomName)
                : this.EffectiveDomName.Equals(other.EffectiveDomName);

            return sameName && this.Attributes.Equals(other.Attributes) && this.Content.Equals(other.Content, comparisonType);
        }

        public override int GetHashCode()
        {
            var hash = (this.EffectiveDomName.GetHashCode() * -1521134295) + this.Attributes.GetHashCode();
            return (hash * -1521134295) + this.Content.GetHashCode();
        }

        public override string ToString() => this.DomName.ToString();
    }
}
