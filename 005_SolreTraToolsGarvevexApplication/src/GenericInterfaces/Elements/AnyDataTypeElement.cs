/*
 * Abstract base for the Float, Enum and Boolean data elements; AttributeElement.Data is typed as
 * it, and TypeProperties.Update switches on its ElementName.
 */
namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements
{
    using SolreTra.Tools.Useful.DataStructures;

    [PlaceHolderTypeFor(typeof(FloatElement))]
    [PlaceHolderTypeFor(typeof(EnumElement))]
    [PlaceHolderTypeFor(typeof(BooleanElement))]
    abstract class AnyDataTypeElement : GenericInterfaceElement
    {
        public AnyDataTypeElement(GenericInterfaceElement parent, DomNode node)
            : base(parent, node)
        { }
    }
}
