/*
 * Element named Range under FirmwareRevisionElement, holding one Minimum and one Maximum child;
 * each stays null if it is never set.
 */
using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements {
    [ElementName("Range")]
    [ElementParent(typeof(FirmwareRevisionElement))]
    internal class RangeElement : GenericInterfaceElement {
        [ChildElement]
        public MinimumElement Minimum { get; private set; }
        [ChildElement]
        public MaximumElement Maximum { get; private set; }

        public RangeElement(GenericInterfaceElement parent, DomNode node) : base(parent, node) { }
    }
}
