/*
 * Describes the device an interface targets: communication settings, vendor, accepted firmware
 * revision, a hosted reset check attribute and model name, each held as one child element
 * reference that stays null until assigned.
 */
namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements
{
    using SolreTra.Tools.Useful.DataStructures;

    [ElementName("Device")]
    [ElementParent(typeof(InterfaceElement))]
    class DeviceElement : GenericInterfaceElement
    {
        [ChildElement]
        public CommunicationElement Communication { get; private set; }

        [ChildElement]
        public VendorElement Vendor { get; private set; }

        /// <summary>
        /// Firmware acceptance can be given as an exact value, a range, or both.
        /// </summary>
        [ChildElement]
        public FirmwareRevisionElement FirmwareRevision { get; private set; }

        [ChildElement]
        public HostedResetCheckAttributeElement HostedResetCheckAttribute { get; private set; }

        [ChildElement]
        public ModelNameElement ModelName { get; private set; }

        public DeviceElement(GenericInterfaceElement parent, DomNode node)
            : base(parent, node)
        { }
    }
}
