/*
 * Wraps a single value element inside a list entry so a list can hold values of any element type.
 * Reading a node builds the child from its first content node through the factory, and ToNode
 * emits the wrapper with that child, or with only attributes when there is no value.
 */
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects.Global;
using SolreTra.Tools.Useful.DataStructures;
using System.Collections.Generic;
using System.Linq;

namespace SolreTra.Tools.Garvevex.Objects.Elements
{
   [ElementName("listElement")]
   public class ListElement : ObjectElement, IValueParent
   {
      public IValue Value { get; set; }

      public ListElement(ObjectElement parent, DomNode node, State state) : base(parent, node, state)
      {
         // With no content, or when the created element is not an IValue, Value is left null.
         this.Value = State.ObjectFactory.Create(this, node.Content.FirstOrDefault(), state) as IValue;
      }

      public ListElement(ObjectElement parent, State state) : base(parent, state)
      {
         // Do Nothing.
      }

      public ObjectElement AsObjectElement() => this;

      public override DomNode ToNode()
      {
         if (this.Value == null)
         {
            return new DomNode(Garvevex.Useful.Xml.DomConstants.JalberioNamespace + this.ElementName, this.Attributes);
         }
         else
         {
            return new DomNode
            (
               Garvevex.Useful.Xml.DomConstants.JalberioNamespace + this.ElementName,
               this.Attributes,
               new List<DomNode> { ((ObjectElement)this.Value).ToNode() }
            );
         }
      }
   }
}
