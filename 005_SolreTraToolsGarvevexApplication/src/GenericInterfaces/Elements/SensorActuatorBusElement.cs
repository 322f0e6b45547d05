/*
 * Element named SensorActuatorBus under CommunicationElement. Its only content is a single
 * BACnetMstp child element, exposed through a private setter.
 */
using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements {
    [ElementName("SensorActuatorBus")]
    [ElementParent(typeof(CommunicationElement))]
    internal class SensorActuatorBusElement : GenericInterfaceElement {
        [ChildElement]
        public BACnetMstpElement BACnetMstp { get; private set; }

        public SensorActuatorBusElement(GenericInterfaceElement parent, DomNode node) : base(parent, node) { }
    }
}
