/*
 * Implements the list value, whose children are listElement wrappers that each hold one value.
 * Callers work with the wrapped values, and the list turns a value into its wrapper through the
 * value's Parent, so values must be created under a wrapper from CreateValueParent before they are
 * stored.
 */
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Extensions;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace SolreTra.Tools.Garvevex.Objects.Elements
{
   [ElementName("list")]
   public class List : ObjectElementWithMultipleChildren<ListElement>, IValue, IValueContainer
   {
      public bool PruneOnDefault => false;

      public int Count => this.Items.Count;

      public IValue this[int indexer]
      {
         get => this.Items[indexer].Value;
         // An index equal to Count appends and any lower index replaces; the value's Parent must
         // be a ListElement or the cast throws.
         set
         {
            if (indexer == this.Items.Count)
            {
               this.Items.Add((ListElement)((ObjectElement)value).Parent);
            }
            else
            {
               this.Items[indexer] = (ListElement)((ObjectElement)value).Parent;
            }
         }
      }

      public List(ObjectElement parent, DomNode node, Global.State state) : base(parent, node, state)
      {
      }

      public List(ObjectElement parent, Global.State state) : base(parent, state)
      {
      }

      /// <summary>
      /// False for negative or out-of-range indexes and for slots holding null, so it never throws.
      /// </summary>
      public bool Contains(int indexer) => indexer >= 0 && this.Items.Count > indexer && this.Items[indexer] != null;

      public void Delete(int indexer) => this.Items.RemoveAt(indexer);

      public void Clear() => this.Items.Clear();

      /// <summary>
      /// A null value inserts a null slot, because the null-conditional yields null instead of
      /// reading Parent.
      /// </summary>
      public void Insert(int indexer, IValue value) => this.Items.Insert(indexer, (ListElement)((ObjectElement)value)?.Parent);

      /// <summary>
      /// The index is ignored: a new wrapper parented to this list is returned but not added until
      /// its value is stored through the indexer.
      /// </summary>
      public IValueParent CreateValueParent(int indexer) => new ListElement(this, this.State);

      /// <summary>
      /// Snapshots the wrapped value, not the listElement wrapper around it.
      /// </summary>
      public ElementState GetChildContent(int indexer) => new ElementState((ObjectElement)this.Items[indexer].Value);

      public void SetChildContent(int indexer, ElementState content) => content.Restore((ObjectElement)this.Items[indexer].Value);

      public IEnumerable<int> GetIndexers()
      {
         for (int i = 0; i < this.Items.Count; i++)
         {
            yield return i;
         }
      }
   }
}
