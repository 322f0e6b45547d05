/*
 * Abstract base for the entries of a Definitions element; the placeholder marks name
 * AttributeElement and EnumerationSetElement as its concrete forms.
 */
namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements
{
    using SolreTra.Tools.Useful.DataStructures;

    [PlaceHolderTypeFor(typeof(AttributeElement))]
    [PlaceHolderTypeFor(typeof(EnumerationSetElement))]
    abstract class DefinitionElement : GenericInterfaceElement
    {
        public DefinitionElement(GenericInterfaceElement parent, DomNode node)
            : base(parent, node)
        { }
    }
}
