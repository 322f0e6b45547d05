/*
 * Represents the enum value element, whose optional set attribute is exposed as an EnumSet. Reads
 * parse the stored text as an integer and cast it, giving null when the attribute is missing.
 */
using SolreTra.Tools.Useful.DataStructures;
using System;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects.Global;

namespace SolreTra.Tools.Garvevex.Objects.Elements
{
   [ElementName("enum")]
   public class Enum : ObjectElementWithContent, IValue
   {
      public EnumSet? Set
      {
         get
         {
            int? rawValue = AttributePropertyHandler<int>.Get("set", this);

            if (rawValue == null)
            {
               return null;
            }
            else
            {
               return (EnumSet)rawValue;
            }
         }
         set
         {
            // Null removes the set attribute; any other EnumSet is cast to its integer and written
            // as invariant text.
            AttributePropertyHandler<int>.Set("set", this, (int?)value);
         }
      }


      public Enum(ObjectElement parent, DomNode node, State state) : base(parent, node, state)
      {
      }

      public Enum(ObjectElement parent, State state) : base(parent, state)
      {
      }
   }
}
