/*
 * Communication section of a Device element; its single child is the sensor-actuator bus, under
 * which BACnet MS/TP settings can sit.
 */
namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements
{
    using SolreTra.Tools.Useful.DataStructures;

    [ElementName("Communication")]
    [ElementParent(typeof(DeviceElement))]
    class CommunicationElement : GenericInterfaceElement
    {
        [ChildElement]
        public SensorActuatorBusElement SensorActuatorBus {get; private set;}

        public CommunicationElement(GenericInterfaceElement parent, DomNode node)
            : base(parent, node)
        { }

    }
}
