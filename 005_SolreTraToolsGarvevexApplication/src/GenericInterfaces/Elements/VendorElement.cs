/*
 * Element named Vendor under DeviceElement, carrying the name attribute as text and the number
 * attribute as a UInt32.
 */
using System;
using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements {
    [ElementName("Vendor")]
    [ElementParent(typeof(DeviceElement))]
    internal class VendorElement : GenericInterfaceElement {
        [AttributeName("name")]
        public String Name { get; private set; }
        [AttributeName("number")]
        public UInt32 Number { get; private set; }

        public VendorElement(GenericInterfaceElement parent, DomNode node) : base(parent, node) { }
    }
}
