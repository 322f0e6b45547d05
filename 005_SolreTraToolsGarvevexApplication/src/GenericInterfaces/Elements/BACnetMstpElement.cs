/*
 * Holds the address range settings of a BACnet MS/TP element nested under the sensor-actuator bus.
 */
namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements
{
    using SolreTra.Tools.Useful.DataStructures;

    [ElementName("BACnetMSTP")]
    [ElementParent(typeof(SensorActuatorBusElement))]
    class BACnetMstpElement : GenericInterfaceElement
    {
        /// <summary>
        /// The initialisers set 254 and 4 before any assignment from the node, so a range exists
        /// even if none is read.
        /// </summary>
        [AttributeName("maxAddress")]
        public byte MaximumAddress { get; private set; } = 254;

        [AttributeName("minAddress")]
        public byte MinimumAddress { get; private set; } = 4;

        public BACnetMstpElement(GenericInterfaceElement parent, DomNode node)
            : base(parent, node)
        { }
    }
}
