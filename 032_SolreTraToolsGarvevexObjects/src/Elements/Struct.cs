/*
 * Treats a struct element as a fixed, position-indexed container of StructElement wrappers, each
 * holding one value. Reads and writes go through Items. The setter stores the value's parent, so a
 * value must first sit inside a StructElement, such as one from CreateValueParent. Delete and
 * Insert always throw.
 */
using System;
using System.Collections.Generic;
using SolreTra.Tools.Useful.DataStructures;
using System.Linq;

namespace SolreTra.Tools.Garvevex.Objects.Elements
{
    /// <summary>
    /// Represents a struct tag in garvevex XML.
    /// </summary>
    [ElementName("struct")]
    public class Struct : ObjectElementWithMultipleChildren<StructElement>, IValue, IValueContainer
    {
        public IValue this[int indexer] { get => Items[indexer].Value; set {
                // Setting at index Count appends. Any other index replaces, and throws when out of
                // range. The cast fails unless the value's parent is a StructElement.
                if (Items.Count == indexer)
                    Items.Add((StructElement)((ObjectElement)value).Parent);
                else
                    Items[indexer] = (StructElement)((ObjectElement)value).Parent;
            } }

        public int Count => Items.Count;

        public Struct(ObjectElement parent, DomNode node, Global.State state) : base(parent, node, state) { }
        public Struct(ObjectElement parent, Global.State state) : base(parent, state) { }

        /// <summary>
        /// Valid indexes run from 0 to Count minus 1. With 3 items, both 3 and -1 give false.
        /// </summary>
        public bool Contains(int indexer) => indexer >= 0 && Items.Count > indexer;
        public void Delete(int indexer) => throw new InvalidOperationException("Elements should not be deleted from structs.");

        public void Insert(int indexer, IValue value) => throw new InvalidOperationException("Elements cannot be inserted into structs.");

        public bool PruneOnDefault => false;

        public IValueParent CreateValueParent(int indexer) => new StructElement(this, State);

        public ElementState GetChildContent(int indexer) => new ElementState(Items[indexer].Value as ObjectElement);

        public void SetChildContent(int indexer, ElementState content) => content.Restore(Items[indexer].Value as ObjectElement);

        public IEnumerable<int> GetIndexers()
        {
            for (int i = 0; i < Items.Count; i++)
                yield return i;
        }
    }
}
