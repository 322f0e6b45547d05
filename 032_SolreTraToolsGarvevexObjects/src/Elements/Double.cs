/*
 * Defines the double value element, which keeps its text and attributes through the
 * content-holding base class and adds nothing.
 */
using System;
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Garvevex.Objects.Global;

namespace SolreTra.Tools.Garvevex.Objects.Elements
{
   [ElementName("double")]
   public class Double : ObjectElementWithContent, IValue
   {
      public Double(ObjectElement parent, DomNode node, State state) : base(parent, node, state)
      {
      }

      public Double(ObjectElement parent, State state) : base(parent, state)
      {
      }
   }
}
