namespace SolreTra.Tools.Useful.DataStructures
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Diagnostics;

    /// <summary>
    /// The content of the DOM Node.
    /// </summary>
    [DebuggerDisplay("{" + nameof(DebuggerDisplay) + ",nq}")]
    public class DomNodeContent : IEnumerable<DomNode>, IEquatable<DomNodeContent>
    {
        /// <summary>
        /// The text.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string text;

        /// <summary>
        /// List of the children nodes.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.RootHidden)]
        private List<DomNode> childNodes;

        /// <summary>
        /// Gets a value indicating whether this instance has neither text nor child nodes.
        /// </summary>
        public bool IsEmpty => this.childNodes.Count == 0 && string.IsNullOrEmpty(this.text);

        /// <summary>
        /// Gets or sets the text.
        /// </summary>
        public string Text
        {
            // Without children a missing text reads as an empty string rather than null; with
            // children it is null so callers can tell the two modes apart.
            get => this.childNodes.Count == 0 ? (this.text ?? string.Empty) : null;
            set
            {
                this.text = value;
                // Children are cleared after the text is stored, so assigning even an empty string
                // switches the content to text mode; the removed children keep their Parent value.
                this.childNodes.Clear();
            }
        }

        /// <summary>
        /// Gets the parent node.
        /// </summary>
        public DomNode Parent { get; }

        /// <summary>
        /// Gets the debugger display.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string DebuggerDisplay => this.childNodes.Count == 0 ? (this.text ?? string.Empty) : $"Count = {this.childNodes.Count}";

        /// <summary>
        /// Initializes a new instance of the <see cref="DomNodeContent"/> class.
        /// </summary>
        /// <param name="parent">The parent node.</param>
        /// <param name="nodes">The collection of nodes.</param>
        internal DomNodeContent(DomNode parent, IEnumerable<DomNode> nodes)
        {
            // Parent is the node owning this content; children added later are given this same
            // node as their parent.
            this.Parent = parent;
            this.childNodes = new List<DomNode>(nodes);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DomNodeContent"/> class.
        /// </summary>
        /// <param name="parent">The parent node.</param>
        /// <param name="text">The text content.</param>
        internal DomNodeContent(DomNode parent, string text)
        {
            this.Parent = parent;
            this.childNodes = new List<DomNode>();
            // Goes through the Text setter so the text-mode rule is applied in one place.
            this.Text = text;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DomNodeContent"/> class.
        /// </summary>
        /// <param name="parent">The parent node.</param>
        internal DomNodeContent(DomNode parent)
        {
            this.Parent = parent;
            this.childNodes = new List<DomNode>();
        }

        /// <summary>
        /// Gets the number of child nodes.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        public int Count => this.childNodes.Count;

        /// <summary>
        /// Gets or sets the <see cref="DomNode"/> at the specified index.
        /// </summary>
        /// <param name="index">The index</param>
        /// <returns>The <see cref="DomNode"/> at the specified index.</returns>
        public DomNode this[int index]
        {
            get => this.childNodes[index];
            set
            {
                // Same single-parent rule as Add; the replaced node is detached.
                var old = this.childNodes[index];
                if (!ReferenceEquals(old, value) && value.Parent != null)
                {
                    throw new ArgumentException("The new child must not have a parent.", nameof(value));
                }

                this.childNodes[index] = value;
                old.Parent = null;
                value.Parent = this.Parent;
            }
        }

        /// <summary>
        /// Gets collection of child nodes with the specified unprefixed <see cref="string"/> local name.
        /// </summary>
        /// <param name="localName">The local name (not namespace prefixed).</param>
        /// <returns>The collection of child nodes with the specified local name.</returns>
        public IEnumerable<DomNode> this[string localName]
        {
            get
            {
                foreach (var node in this.childNodes)
                {
                    // Matches by DomNode.Name against a plain string, unlike the DomName indexer
                    // which compares the effective name including namespace.
                    if (node.Name == localName)
                    {
                        yield return node;
                    }
                }
            }
        }

        /// <summary>
        /// Gets collection of child nodes with the specified <see cref="DomName"/>.
        /// </summary>
        /// <param name="name">The <see cref="DomName"/>.</param>
        /// <returns>The collection of child nodes with the specified name.</returns>
        public IEnumerable<DomNode> this[DomName name]
        {
            get
            {
                // The check only runs when enumeration starts, because iterator bodies are
                // deferred.
                if (name == null)
                {
                    throw new ArgumentNullException(nameof(name), $"{nameof(name)} cannot be null.");
                }

                foreach (var node in this.childNodes)
                {
                    if (node.EffectiveDomName.Equals(name))
                    {
                        yield return node;
                    }
                }
            }
        }

        /// <summary>
        /// Adds the specified child node.
        /// </summary>
        /// <param name="child">The child node to add.</param>
        public void Add(DomNode child)
        {
            // A node may belong to only one parent; it must be detached first, and the check
            // precedes the add so a rejected node leaves the list unchanged.
            if (child.Parent != null)
            {
                throw new ArgumentException("The new child must not have a parent.", nameof(child));
            }

            this.childNodes.Add(child);
            // The parent is set after the node is in the list, so a failed add never leaves a
            // dangling parent.
            child.Parent = this.Parent;
        }

        /// <summary>
        /// Deletes the child with the specified node.
        /// </summary>
        /// <param name="child">The child node to delete.</param>
        public void Delete(DomNode child)
        {
            // Parent is cleared even when the node was not in this list, which detaches it from
            // whatever it belonged to.
            this.childNodes.Remove(child);
            child.Parent = null;
        }

        /// <summary>
        /// Deletes the child with the specified index.
        /// </summary>
        /// <param name="index">The index of the child node to delete.</param>
        public void Delete(int index)
        {
            // The node is read before removal so its parent can be cleared afterwards; an invalid
            // index throws before anything changes.
            var child = this.childNodes[index];

            this.childNodes.RemoveAt(index);
            child.Parent = null;
        }

        /// <summary>
        /// Sorts the elements in the <see cref="List{DomNode}"/> using the specified comparison delegate.
        /// </summary>
        /// <param name="comparator">The <see cref="Func{T1, T2, TResult}"/> to use when comparing elements.</param>
        public void Sort(Func<DomNode, DomNode, int> comparator)
        {
            // List.Sort is not stable, so children comparing equal may change relative order.
            Comparison<DomNode> comparison = new Comparison<DomNode>(comparator.Invoke);
            this.childNodes.Sort(comparison);
        }

        /// <summary>
        /// Inserts the specified node element into the collection at the specified index.
        /// </summary>
        /// <param name="index">The index.</param>
        /// <param name="node">The node to be inserted.</param>
        public void Insert(int index, DomNode node)
        {
            // Same single-parent rule as Add, checked before insertion.
            if (node.Parent != null)
            {
                throw new ArgumentException("The new child must not have a parent.", nameof(node));
            }

            this.childNodes.Insert(index, node);
            node.Parent = this.Parent;
        }

        #region IEnumerable`DomNode` Implementation

        /// <summary>
        /// Returns an enumerator that iterates through the collection.
        /// </summary>
        /// <returns>An enumerator that can be used to iterate through the collection.</returns>
        public IEnumerator<DomNode> GetEnumerator() => this.childNodes.GetEnumerator();

        /// <summary>
        /// Returns an enumerator that iterates through a collection.
        /// </summary>
        /// <returns>An <see cref="IEnumerator" /> object that can be used to iterate through the collection.</returns>
        IEnumerator IEnumerable.GetEnumerator() => this.childNodes.GetEnumerator();

        #endregion

        #region IEquatable`DomNodeContent` Implementation

        /// <summary>
        /// Determines whether the specified <see cref="object" />, is equal to this instance.
        /// </summary>
        /// <param name="obj">The <see cref="object"/> to compare with this instance.</param>
        /// <returns><c>true</c> if the specified <see cref="object"/> is equal to this instance; otherwise, <c>false</c>.</returns>
        public override bool Equals(object obj)
        {
            return obj is DomNodeContent content && this.Equals(content);
        }

        /// <summary>
        /// Indicates whether the current object is equal to another object of the same type.
        /// </summary>
        /// <param name="other">An object to compare with this object.</param>
        /// <returns><c>true</c> if the current object is equal to the <paramref name="other" />.</returns>
        public bool Equals(DomNodeContent other)
        {
            return this.Equals(other, DomNodeComparison.EffectiveNamespaces);
        }

        /// <summary>
        /// Indicates whether the current object is equal to another object of the same type.
        /// </summary>
        /// <param name="other">An object to compare with this object.</param>
        /// <param name="comparisonType">The <see cref="DomNodeComparison"/> type.</param>
        /// <returns><c>true</c> if the current object is equal to the <paramref name="other" />.</returns>
        public bool Equals(DomNodeContent other, DomNodeComparison comparisonType)
        {
            // Reference check first handles the same instance and two null references cheaply.
            if (this == other)
            {
                return true;
            }

            if (other == null)
            {
                return false;
            }

            // Text is null for any content with children, so this also rejects
            // text-versus-children mismatches; two text contents with null and empty text compare
            // equal.
            if (this.Text != other.Text)
            {
                return false;
            }

            if (this.Count != other.Count)
            {
                return false;
            }

            // Children are compared in order and pairwise with the given comparison mode, so the
            // same children in another order are not equal.
            for (int i = 0; i < this.Count; i++)
            {
                if (!this[i].Equals(other[i], comparisonType))
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Gets the hash code.
        /// </summary>
        /// <returns>The hash code for this instance.</returns>
        public override int GetHashCode()
        {
            if (this.childNodes.Count == 0)
            {
                const int magicNumber = -1185613040;
                // Text mode hashes the text, treating null as empty to match the Text getter used
                // by Equals.
                return magicNumber + (this.Text ?? string.Empty).GetHashCode();
            }
            else
            {
                // A different seed for child mode keeps it separate from the text-mode hash
                // family.
                const int magicNumber = -1910836080;
                int result = magicNumber;
                foreach (var child in this.childNodes)
                {
                    // Multiply-then-add makes the result depend on child order, matching the
                    // ordered comparison in Equals; overflow wraps silently in unchecked context.
                    result = (result * -1521134295) + child.GetHashCode();
                }

                return result;
            }
        }

        #endregion
    }
}
