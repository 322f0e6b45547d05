/*
 * Defines the date value element, which keeps its text and attributes through the content-holding
 * base class unchanged.
 */
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Garvevex.Objects.Global;

namespace SolreTra.Tools.Garvevex.Objects.Elements
{
   [ElementName("date")]
   public class Date : ObjectElementWithContent, IValue
   {
      public Date(ObjectElement parent, DomNode node, State state) : base(parent, node, state)
      {
      }

      public Date(ObjectElement parent, State state) : base(parent, state)
      {
      }
   }
}
