/*
 * Defines the numeric element, which has no content; ToNode writes only its name and attributes.
 */
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Garvevex.Objects.Global;

namespace SolreTra.Tools.Garvevex.Objects.Elements
{
   [ElementName("numeric")]
   public class Numeric : ObjectElement, IValue
   {
      public Numeric(ObjectElement parent, State state) : base(parent, state)
      {
      }

      public Numeric(ObjectElement parent, DomNode node, State state) : base(parent, node, state)
      {
      }

      public override DomNode ToNode()
      {
         return new DomNode(Garvevex.Useful.Xml.DomConstants.JalberioNamespace + this.ElementName, this.Attributes);
      }
   }
}
