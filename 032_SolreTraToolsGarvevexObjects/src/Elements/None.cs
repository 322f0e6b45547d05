/*
 * Defines the none value element; ToNode writes only its name and attributes, so no text content
 * goes into the output node.
 */
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Garvevex.Objects.Global;

namespace SolreTra.Tools.Garvevex.Objects.Elements
{
   [ElementName("none")]
   public class None : ObjectElementWithContent, IValue
   {
      public None(ObjectElement parent, State state) : base(parent, state)
      {
      }

      public None(ObjectElement parent, DomNode node, State state) : base(parent, node, state)
      {
      }

      public override DomNode ToNode()
      {
         return new DomNode(Garvevex.Useful.Xml.DomConstants.JalberioNamespace + this.ElementName, this.Attributes);
      }
   }
}
