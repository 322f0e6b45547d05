/*
 * Wraps exactly one value element inside a data element, which is the node an object property
 * holds. Reading a node builds the child from its first content node, and ToNode writes that child
 * back as the only child.
 */
using SolreTra.Tools.Useful.DataStructures;
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Garvevex.Objects.Global;

namespace SolreTra.Tools.Garvevex.Objects.Elements
{
   [ElementName("data")]
   public class Data : ObjectElement, IValueParent
   {
      public IValue Value { get; set; }

      public Data(ObjectElement parent, DomNode node, State state) : base(parent, node, state)
      {
         // Only the first content node is used; with no content, or when the factory result is not
         // an IValue, Value stays null.
         this.Value = State.ObjectFactory.Create(this, node.Content.FirstOrDefault(), state) as IValue;
      }

      public Data(ObjectElement parent, State state) : base(parent, state)
      {
         // Do Nothing.
      }

      public ObjectElement AsObjectElement() => this;

      /// <summary>
      /// A null Value gives a childless data node that keeps only its attributes.
      /// </summary>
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
