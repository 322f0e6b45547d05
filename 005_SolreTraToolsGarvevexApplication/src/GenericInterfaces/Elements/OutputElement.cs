/*
 * Models an Output point and its Value child. A "Value" node under an OutputElement resolves to
 * OutputValueElement through its ElementParent marking.
 */
using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements
{
    /// <summary>
    /// An output element.
    /// </summary>
    [ElementName("Output")]
    [ElementParent(typeof(PointsElement))]
    internal class OutputElement : PointsPrototypeElement
    {
        [ChildElement]
        public OutputValueElement Value { get; private set; }

        public OutputElement(GenericInterfaceElement parent, DomNode node) : base(parent, node) { }
    }
    [ElementName("Value")]
    [ElementParent(typeof(OutputElement))]
    internal class OutputValueElement : GenericInterfaceElement
    {
        [AttributeName("type")]
        public AttributeOwnershipType Type { get; private set; } = AttributeOwnershipType.Configurable;

        /// <summary>
        /// Kept at 85 unless a property attribute overrides it.
        /// </summary>
        [AttributeName("property")]
        public uint Property { get; private set; } = 85;

        [AttributeName("reinforceWrite")]
        public bool ReinforceWrite { get; private set; }

        [AttributeName("writeStrategy")]
        public AttributeWriteStrategy WriteStrategy { get; private set; }

        /// <summary>
        /// Holds the first child node matching the element names resolved for AnyDataTypeElement,
        /// or null when none matches.
        /// </summary>
        [ChildElement]
        public AnyDataTypeElement Value { get; private set; }

        public OutputValueElement(GenericInterfaceElement parent, DomNode node) : base(parent, node) { }
    }
}
