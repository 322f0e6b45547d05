/*
 * Defines the attrref element, a value element with text content that also counts as a reference;
 * both constructors only pass their arguments to the content-holding base class.
 */
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects.Global;
using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Objects.Elements
{
   [ElementName("attrref")]
   public class AttributeReference : ObjectElementWithContent, IReferenceElement, IValue
   {
      public AttributeReference(ObjectElement parent, DomNode node, State state)
         : base(parent, node, state)
      {
      }

      public AttributeReference(ObjectElement parent, State state)
         : base(parent, state)
      {
      }
   }
}
