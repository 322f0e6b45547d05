/*
 * Defines the long value element, which keeps its text and attributes through the content-holding
 * base class unchanged.
 */
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Garvevex.Objects.Global;

namespace SolreTra.Tools.Garvevex.Objects.Elements
{
   [ElementName("long")]
   public class Long : ObjectElementWithContent, IValue
   {
      public Long(ObjectElement parent, DomNode node, State state) : base(parent, node, state)
      {
      }

      public Long(ObjectElement parent, State state) : base(parent, state)
      {
      }
   }
}
