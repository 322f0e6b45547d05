/*
 * Defines the hexBinary value element, which keeps its text and attributes through the
 * content-holding base class unchanged.
 */
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Garvevex.Objects.Global;

namespace SolreTra.Tools.Garvevex.Objects.Elements
{
   [ElementName("hexBinary")]
   public class HexBinary : ObjectElementWithContent, IValue
   {
      public HexBinary(ObjectElement parent, DomNode node, State state) : base(parent, node, state)
      {
      }

      public HexBinary(ObjectElement parent, State state) : base(parent, state)
      {
      }
   }
}
