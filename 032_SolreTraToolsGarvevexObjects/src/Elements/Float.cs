/*
 * Defines the float value element, which keeps its text and attributes through the content-holding
 * base class unchanged.
 */
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Garvevex.Objects.Global;

namespace SolreTra.Tools.Garvevex.Objects.Elements
{
   [ElementName("float")]
   public class Float : ObjectElementWithContent, IValue
   {
      public Float(ObjectElement parent, DomNode node, State state) : base(parent, node, state)
      {
      }

      public Float(ObjectElement parent, State state) : base(parent, state)
      {
      }
   }
}
