/*
 * Override form of the Enum data element under override values and attributes; only its nullable
 * default is carried, and TypeProperties.Update applies it to the EnumProperties already stored
 * under MeasurementSystem.None.
 */
namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements
{
    using System;
    using SolreTra.Tools.Useful.DataStructures;

    [ElementName("Enum")]
    [ElementParent(typeof(OverrideValueElement))]
    [ElementParent(typeof(OverrideAttributeElement))]
    class EnumOverrideElement : OverrideAnyDataTypeElement
    {
        [AttributeName("default")]
        public ushort? Default { get; private set; }

        public EnumOverrideElement(GenericInterfaceElement parent, DomNode node)
            : base(parent, node)
        { }
    }
}
