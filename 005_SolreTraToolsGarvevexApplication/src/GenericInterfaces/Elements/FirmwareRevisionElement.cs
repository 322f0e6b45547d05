/*
 * Firmware revision constraint of a device, holding an exact match child, a range child, or both;
 * each reference stays null when that child is not assigned.
 */
namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements
{
    using SolreTra.Tools.Useful.DataStructures;

    [ElementName("FirmwareRevision")]
    [ElementParent(typeof(DeviceElement))]
    class FirmwareRevisionElement : GenericInterfaceElement
    {
        [ChildElement]
        public FirmwareRevisionExactMatchElement ExactMatch { get; private set; }

        [ChildElement]
        public RangeElement Range { get; private set; }

        public FirmwareRevisionElement(GenericInterfaceElement parent, DomNode node)
            : base(parent, node)
        { }
    }
}
