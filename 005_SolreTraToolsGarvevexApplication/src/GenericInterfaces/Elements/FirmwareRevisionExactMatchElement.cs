/*
 * Exact firmware revision requirement; the revision is taken from the element's text content and
 * kept as a string, with no numeric parsing here.
 */
namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements
{
    using SolreTra.Tools.Useful.DataStructures;

    [ElementName("ExactMatch")]
    [ElementParent(typeof(FirmwareRevisionElement))]
    class FirmwareRevisionExactMatchElement : GenericInterfaceElement
    {
        [Content]
        public string Value { get; private set; }

        public FirmwareRevisionExactMatchElement(GenericInterfaceElement parent, DomNode node)
            : base(parent, node)
        { }
    }
}
