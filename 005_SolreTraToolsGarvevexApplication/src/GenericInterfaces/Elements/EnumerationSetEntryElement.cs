/*
 * One entry of an enumeration set: the value attribute gives its number, and the element's text
 * content becomes DisplayText through the Content mark.
 */
namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements
{
    using SolreTra.Tools.Useful.DataStructures;

    [ElementName("Entry")]
    [ElementParent(typeof(EnumerationSetElement))]
    class EnumerationSetEntryElement : GenericInterfaceElement
    {
        [AttributeName("value")]
        public ushort Value { get; private set; }

        [Content]
        public string DisplayText { get; private set; }

        public EnumerationSetEntryElement(GenericInterfaceElement parent, DomNode node)
            : base(parent, node)
        { }
    }
}
