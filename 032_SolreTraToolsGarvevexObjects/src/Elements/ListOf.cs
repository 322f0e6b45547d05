/*
 * Implements the listof value, which stores its value elements directly as children with no
 * wrapper. Values are placed through the indexer, Insert, or a ListOfSlot from CreateValueParent,
 * which writes its value into a fixed position of the owning list.
 */
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects.Global;
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Extensions;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace SolreTra.Tools.Garvevex.Objects.Elements
{
   [ElementName("listof")]
   public class ListOf : ObjectElementWithMultipleChildren<ObjectElement>, IValue, IValueContainer
   {
      public bool PruneOnDefault => false;

      public int Count => this.Items.Count;

      public IValue this[int indexer]
      {
         // Returns null when the stored element is not an IValue.
         get => this.Items[indexer] as IValue;
         set
         {
            // An index equal to Count appends; a value that is not an ObjectElement is stored as
            // null through the as-cast.
            if (indexer == this.Items.Count)
            {
               this.Items.Add(value as ObjectElement);
            }
            else
            {
               this.Items[indexer] = value as ObjectElement;
            }
         }
      }

      public ListOf(ObjectElement parent, DomNode node, State state) : base(parent, node, state)
      {
      }

      public ListOf(ObjectElement parent, State state) : base(parent, state)
      {
      }

      /// <summary>
      /// False for negative or out-of-range indexes and for null slots, so callers can probe
      /// without catching.
      /// </summary>
      public bool Contains(int indexer) => indexer >= 0 && this.Items.Count > indexer && this.Items[indexer] != null;

      public void Delete(int indexer) => this.Items.RemoveAt(indexer);

      public void Insert(int indexer, IValue value) => this.Items.Insert(indexer, value as ObjectElement);

      public IValueParent CreateValueParent(int indexer) => new ListOfSlot(indexer, this);

      public ElementState GetChildContent(int indexer) => new ElementState(this.Items[indexer]);

      public void SetChildContent(int indexer, ElementState content) => content.Restore(this.Items[indexer]);

      public IEnumerable<int> GetIndexers()
      {
         for (int i = 0; i < this.Items.Count; i++)
         {
            yield return i;
         }
      }

      /// <summary>
      /// Acts as the value parent for a position in a ListOf; it has no element of its own, so
      /// element-based lookups resolve to the owning list.
      /// </summary>
      public class ListOfSlot : IValueParent
      {
         /// <summary>
         /// Fixed when the slot is created; later inserts or deletes in the list shift which item
         /// this slot reads and writes.
         /// </summary>
         private int Index { get; set; }

         public ListOf Parent { get; set; }

         public IValue Value
         {
            get => this.Parent.Items[this.Index] as IValue;
            set
            {
               // When the slot sits one past the end it appends, as a slot made by
               // CreateValueParent(Count) does on its first write.
               if (this.Parent.Items.Count == this.Index)
               {
                  this.Parent.Items.Add(value as ObjectElement);
               }
               else
               {
                  this.Parent.Items[this.Index] = value as ObjectElement;
               }
            }
         }

         public ListOfSlot(int index, ListOf parent)
         {
            this.Index = index;
            this.Parent = parent;
         }

         public ObjectElement AsObjectElement() => this.Parent;

         public ObjectElement GetParent() => this.Parent;
      }
   }
}
