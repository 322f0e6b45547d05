/*
 * Reads a Minimum bound under a range: the text content is kept as an unparsed string, and
 * IsExclusive is false unless the exclusive attribute is present.
 */
using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements
{
    [ElementName("Minimum")]
    [ElementParent(typeof(RangeElement))]
    internal class MinimumElement : GenericInterfaceElement
    {
        [Content]
        public string Value { get; private set; }

        [AttributeName("exclusive")]
        public bool IsExclusive { get; private set; }

        public MinimumElement(GenericInterfaceElement parent, DomNode node) : base(parent, node) { }
    }
}
