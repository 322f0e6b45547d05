/*
 * Reads three numeric attributes of a HostedResetCheckAttribute node under a device. Each property
 * stays 0 when its attribute is absent, because the base constructor assigns only the attributes
 * it finds.
 */
using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements
{
    [ElementName("HostedResetCheckAttribute")]
    [ElementParent(typeof(DeviceElement))]
    internal class HostedResetCheckAttributeElement : GenericInterfaceElement
    {
        [AttributeName("class")]
        public ushort Class { get; private set; }

        [AttributeName("instance")]
        public uint BACnetInstance { get; private set; }

        [AttributeName("property")]
        public uint Property { get; private set; }

        public HostedResetCheckAttributeElement(GenericInterfaceElement parent, DomNode node) : base(parent, node) { }
    }
}
