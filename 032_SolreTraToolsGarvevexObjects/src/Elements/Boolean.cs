/*
 * Defines the boolean value element, which keeps its text content and attributes through the
 * content-holding base class and adds no members of its own.
 */
using System;
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Garvevex.Objects.Global;

namespace SolreTra.Tools.Garvevex.Objects.Elements
{
   [ElementName("boolean")]
   public class Boolean : ObjectElementWithContent, IValue
   {
      public Boolean(ObjectElement parent, DomNode node, State state) : base(parent, node, state)
      {
      }

      public Boolean(ObjectElement parent, State state) : base(parent, state)
      {
      }
   }
}
