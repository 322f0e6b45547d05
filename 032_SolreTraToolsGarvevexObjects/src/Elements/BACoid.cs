/*
 * Represents the BACoid element, a referencing value whose id attribute is exposed as a ClassSet.
 * Reads go through AttributePropertyHandler, so a missing id gives null and stored text is parsed
 * as an integer with the invariant culture before the cast.
 */
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects.Global;

namespace SolreTra.Tools.Garvevex.Objects.Elements
{
   [ElementName("BACoid")]
   public class BACoid : ObjectElementWithContent, IReferenceElement, IValue
   {
      public ClassSet? Id
      {
         get
         {
            int? rawValue = AttributePropertyHandler<int>.Get("id", this);

            if (rawValue == null)
            {
               return null;
            }
            else
            {
               return (ClassSet)rawValue;
            }
         }
         set
         {
            // Assigning null removes the id attribute instead of writing empty text; any other
            // value is stored as its integer text, so a ClassSet cast from 12 is written as "12".
            AttributePropertyHandler<int>.Set("id", this, (int?)value);
         }
      }


      public BACoid(ObjectElement parent, DomNode node, State state) : base(parent, node, state)
      {
         // Do Nothing.
      }

      public BACoid(ObjectElement parent, State state) : base(parent, state)
      {
         //this is the related object set
         this.Attributes["id"] = "0";
         //this is to indicate an empty BACo
         this.Content = "0";
      }
   }
}
