/*
 * Takes a snapshot of an element's text content and attributes so it can be compared with another
 * snapshot or written back onto an element. Snapshots come from a live element, from plain text,
 * or from text plus explicit attribute pairs, and Restore copies one onto a target.
 */
using SolreTra.Tools.Garvevex.Useful.Xml;
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Extensions;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SolreTra.Tools.Garvevex.Objects.Elements
{
   public class ElementState : IEquatable<ElementState>
   {
      public string Content { get; private set; }

      public ObjectElementAttributesCollection Attributes { get; private set; }

      /// <summary>
      /// True only when the nil attribute exists and its text converts to true; setting true writes
      /// "1", setting false removes the attribute if present.
      /// </summary>
      private bool IsNull
      {
         get
         {
            string rawValue;
            return this.Attributes.TryGetValue(DomConstants.Nil, out rawValue) && rawValue.ToBoolean();
         }
         set
         {
            if (value)
            {
               this.Attributes[DomConstants.Nil] = "1";
            }
            else if (this.Attributes.Keys.Contains(DomConstants.Nil))
            {
               this.Attributes.Keys.Remove(DomConstants.Nil);
            }
         }
      }

      /// <summary>
      /// Elements without text content, such as containers, snapshot as empty content, so only
      /// their attributes take part in comparisons.
      /// </summary>
      public ElementState(ObjectElement e)
      {
         ObjectElementWithContent elementWithContent = e as ObjectElementWithContent;
         if (elementWithContent != null)
         {
            this.Content = elementWithContent.Content;
         }
         else
         {
            this.Content = string.Empty;
         }

         this.Attributes = new ObjectElementAttributesCollection(e.Attributes);
      }

      /// <summary>
      /// A null string is recorded as empty content plus the nil attribute, which keeps it distinct
      /// from a real empty string when the snapshot is compared or restored.
      /// </summary>
      public ElementState(string content)
      {
         this.Attributes = new ObjectElementAttributesCollection();
         if (content == null)
         {
            this.Content = string.Empty;
            this.IsNull = true;
         }
         else
         {
            this.Content = content;
         }
      }

      /// <summary>
      /// Unlike the single-string constructor, a null content is kept as null here and no nil
      /// attribute is added.
      /// </summary>
      public ElementState(string content, params KeyValuePair<DomName, string>[] values)
      {
         this.Content = content;
         this.Attributes = new ObjectElementAttributesCollection(values);
      }

      /// <summary>
      /// The target's attributes are cleared before the snapshot's are added, so attributes the
      /// snapshot lacks do not survive; content is written only to elements that hold content.
      /// </summary>
      public void Restore(ObjectElement element)
      {
         element.Attributes.Clear();
         element.Attributes.AddRange(this.Attributes);

         ObjectElementWithContent elementWithContent = element as ObjectElementWithContent;
         if (elementWithContent != null)
         {
            elementWithContent.Content = this.Content;
         }
      }

      public bool Equals(ElementState other)
      {
         return this == other;
      }

      public override bool Equals(object obj)
      {
         return obj is ElementState && this.Equals(obj as ElementState);
      }

      /// <summary>
      /// Starts from 13 and folds in content, then each attribute key and value in order with a
      /// factor of 31, so null content with no attributes hashes to 403.
      /// </summary>
      public override int GetHashCode()
      {
         int hash = 13;
         hash = (hash * 31) + (this.Content == null ? 0 : this.Content.GetHashCode());
         foreach (KeyValuePair<DomName, string> val in this.Attributes)
         {
            hash = (hash * 31) + val.Key.GetHashCode();
            hash = (hash * 31) + val.Value.GetHashCode();
         }

         return hash;
      }
      public static bool operator ==(ElementState a, ElementState b)
      {
         if (ReferenceEquals(a, b))
         {
            return true;
         }

         if (ReferenceEquals(a, null) || ReferenceEquals(b, null))
         {
            return false;
         }

         // Attributes are compared in order with SequenceEqual, so two snapshots holding the same
         // pairs in a different order compare unequal.
         return a.Content == b.Content && a.Attributes.SequenceEqual(b.Attributes);
      }
      public static bool operator !=(ElementState a, ElementState b) => !(a == b);
   }
}
