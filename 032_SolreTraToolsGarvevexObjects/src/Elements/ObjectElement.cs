/*
 * Is the base of every element in the object tree, holding the shared State, a parent link and an
 * attributes collection. Elements are built either empty or from a parsed DomNode, turned back
 * into nodes by ToNode, and get their XML name from the ElementNameAttribute on their class.
 */
using SolreTra.Tools.Garvevex.Objects.Global;
using SolreTra.Tools.Garvevex.Useful.Xml;
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Useful.Extensions.Exceptions;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace SolreTra.Tools.Garvevex.Objects.Elements
{
   public abstract class ObjectElement
   {
      public abstract DomNode ToNode();

      public State State { get; }

      public ObjectElementAttributesCollection Attributes { get; }

      public ObjectElement Parent { get; }

      public ObjectElement(ObjectElement parent, State state)
      {
         // State is required; a null state throws here, while a null parent is allowed for a root
         // element.
         this.State = state.ThrowOnNullArgument(nameof(state));
         this.Attributes = new ObjectElementAttributesCollection();
         this.Parent = parent;
      }

      public ObjectElement(ObjectElement parent, DomNode node, State state)
      {
         this.State = state.ThrowOnNullArgument(nameof(state));
         this.Parent = parent;
         // Attributes come from the node; content and children are left to derived constructors.
         this.Attributes = new ObjectElementAttributesCollection(node.Attributes);
      }

      /// <summary>
      /// Returns null when this element is not a T, instead of throwing.
      /// </summary>
      public T As<T>() where T : ObjectElement => this as T;

      public bool Null
      {
         get
         {
            string rawValue;
            // True only when the nil attribute exists and its text converts to true; setting false
            // removes the attribute.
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

      public string ElementName
      {
         get
         {
            // ElementNameAttribute is declared with Inherited false, so a subclass without its own
            // tag is not given its base class's name and reaches the throw below.
            ElementNameAttribute elementNameAttribute = this.GetType().GetCustomAttributes(typeof(ElementNameAttribute), true).FirstOrDefault() as ElementNameAttribute;

            if (elementNameAttribute != null)
            {
               return elementNameAttribute.Name;
            }
            else
            {
               throw new InvalidOperationException("ObjectElement does not have an ElementName attribute.");
            }
         }
      }

      /// <summary>
      /// The copy is made by writing this element to a node and rebuilding it through the factory
      /// under the new parent, so it holds only what ToNode writes out.
      /// </summary>
      public ObjectElement Clone(ObjectElement parent) => this.State.ObjectFactory.Create(parent, this.ToNode(), this.State);
   }
}
