using System;
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Garvevex.Objects.Global;

namespace SolreTra.Tools.Garvevex.Objects.Elements
{
    /// <summary>
    /// An element holding its children by position. Indexes are dense from zero, and assigning at
    /// Count appends.
    /// </summary>
    [ElementName("array")]
    public class Array : ObjectElementWithMultipleChildren<ObjectElement>, IValue, IValueContainer
    {
        public bool PruneOnDefault { get { return false; } }
        public int Count { get { return Items.Count; } }

        public IValue this[int indexer]
        {
            get { return Items[indexer] as IValue; }
            set
            {
                // Only index Count appends. A larger index is passed to the Items indexer and is
                // not padded.
                if (indexer == Items.Count)
                    Items.Add(value as ObjectElement);
                else
                    Items[indexer] = value as ObjectElement;
            }
        }

        public Array(ObjectElement parent, DomNode node, State state)
            : base(parent, node, state)
        { }

        public Array(ObjectElement parent, State state)
            : base(parent, state)
        { }

        /// <summary>
        /// A slot that exists but holds null counts as absent, and so does a negative index.
        /// </summary>
        public bool Contains(int indexer) { return indexer >= 0 && Items.Count > indexer && Items[indexer] != null; }
        public void Delete(int indexer) { Items.RemoveAt(indexer); }
        public void Insert(int indexer, IValue value) { Items.Insert(indexer, value as ObjectElement); }

        public IValueParent CreateValueParent(int indexer)
        {
            return new ArraySlot(indexer, this);
        }

        /// <summary>
        /// Returns the state of the element without modifying it.
        /// </summary>
        public ElementState GetChildContent(int indexer) { return new ElementState(Items[indexer]); }

        /// <summary>
        /// Sets the state of the given child.
        /// </summary>
        public void SetChildContent(int indexer, ElementState content) { content.Restore(Items[indexer]); }

        /// <summary>
        /// Gets a list containing all possible indexers on this array.
        /// </summary>
        public IEnumerable<int> GetIndexers()
        {
            for (var i = 0; i < Items.Count; i++)
                yield return i;
        }

        #region Helper Classes

        /// <summary>
        /// An array slot denotes a single spot in the array.
        /// </summary>
        public class ArraySlot : IValueParent
        {
            /// <summary>
            /// The index in the array.
            /// </summary>
            int Index { get; set; }

            /// <summary>
            /// The array this slot belongs to.
            /// </summary>
            public Array Parent { get; set; }

            /// <summary>
            /// Gets/sets the value of the array slot.
            /// </summary>
            public IValue Value
            {
                get { return Parent.Items[Index] as IValue; }
                set
                {
                    // As with the array indexer, writing when Index equals Count appends, which is
                    // how a new trailing element is created.
                    if (Parent.Items.Count == Index)
                        Parent.Items.Add(value as ObjectElement);
                    else
                        Parent.Items[Index] = value as ObjectElement;
                }
            }

            /// <summary>
            /// Initializes the array slot.
            /// </summary>
            public ArraySlot(int index, Array parent)
            {
                this.Index = index;
                this.Parent = parent;
            }

            /// <summary>
            /// Gets the array which belongs to this slot as an object element.
            /// </summary>
            public ObjectElement AsObjectElement()
            {
                return this.Parent;
            }

            /// <summary>
            /// Gets the parent of the array this element belongs to.
            /// </summary>
            public ObjectElement GetParent()
            {
                return Parent;
            }
        }

        #endregion
    }
}
