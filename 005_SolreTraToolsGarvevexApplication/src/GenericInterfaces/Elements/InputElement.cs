/*
 * Models an Input point and its Value child. The factory picks InputValueElement for a "Value"
 * node here because that type names InputElement as its parent, which separates it from the other
 * Value element types.
 */
using SolreTra.Tools.Useful.DataStructures;
using System;

namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements
{
    /// <summary>
    /// A point element.
    /// </summary>
    [ElementName("Input")]
    [ElementParent(typeof(PointsElement))]
    internal class InputElement : PointsPrototypeElement
    {
        [ChildElement]
        public InputValueElement Value { get; private set; }

        public InputElement(GenericInterfaceElement parent, DomNode node) : base(parent, node) { }
    }
    [ElementName("Value")]
    [ElementParent(typeof(InputElement))]
    internal class InputValueElement : GenericInterfaceElement
    {
        /// <summary>
        /// With no type attribute this stays at the enum's default value.
        /// </summary>
        [AttributeName("type")]
        public AttributeOwnershipType Type { get; private set; }

        /// <summary>
        /// Keeps 85 when the node has no property attribute, because the base constructor skips
        /// missing attributes.
        /// </summary>
        [AttributeName("property")]
        public uint Property { get; private set; } = 85;

        [AttributeName("reinforceWrite")]
        public bool ReinforceWrite { get; private set; }

        [AttributeName("writeStrategy")]
        public AttributeWriteStrategy WriteStrategy { get; private set; }

        [ChildElement]
        public AnyDataTypeElement Value { get; private set; }

        public InputValueElement(GenericInterfaceElement parent, DomNode node) : base(parent, node) { }
    }
}
