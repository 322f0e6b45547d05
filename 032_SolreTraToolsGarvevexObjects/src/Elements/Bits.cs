/*
 * Represents the bits element, a value with text content plus an optional integer set attribute.
 */
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Garvevex.Objects.Global;

namespace SolreTra.Tools.Garvevex.Objects.Elements
{
   [ElementName("bits")]
   public class Bits : ObjectElementWithContent, IValue
   {
      /// <summary>
      /// Absent attribute reads as null, and setting null removes it; other values are written as
      /// invariant integer text.
      /// </summary>
      public int? Set
      {
         get
         {
            return AttributePropertyHandler<int>.Get("set", this);
         }
         set
         {
            AttributePropertyHandler<int>.Set("set", this, value);
         }
      }


      public Bits(ObjectElement parent, DomNode node, State state) : base(parent, node, state)
      {
      }

      public Bits(ObjectElement parent, State state) : base(parent, state)
      {
      }
   }
}
