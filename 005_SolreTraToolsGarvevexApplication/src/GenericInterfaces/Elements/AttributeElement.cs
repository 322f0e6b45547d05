/*
 * Describes one attribute definition inside Definitions: identifier, name, ownership type, write
 * settings and one Float, Enum or Boolean data child, which PointAttributeModel turns into
 * per-measurement-system properties.
 */
namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements
{
    using SolreTra.Tools.Useful.DataStructures;

    [ElementName("Attribute")]
    [ElementParent(typeof(DefinitionsElement))]
    class AttributeElement : DefinitionElement
    {
        [AttributeName("id")]
        public string Id { get; private set; }

        [AttributeName("name")]
        public string Name { get; private set; }

        [AttributeName("linked")]
        public bool Linked { get; private set; }

        [AttributeName("type")]
        public AttributeOwnershipType Type { get; private set; }

        [AttributeName("reinforceWrite")]
        public bool ReinforceWrite { get; private set; }

        [AttributeName("writeStrategy")]
        public AttributeWriteStrategy WriteStrategy { get; private set; }

        [ChildElement]
        public AnyDataTypeElement Data { get; private set; }

        /// <summary>
        /// Starts at 85 before any value from the node is assigned; PointAttributeModel narrows it
        /// through ushort into AttributeSet.
        /// </summary>
        [AttributeName("property")]
        public uint Property { get; private set; } = 85;

        public AttributeElement(GenericInterfaceElement parent, DomNode node)
            : base(parent, node)
        { }
    }
}
