/*
 * Enum data description for attributes, input values and output values; Set holds a text value,
 * and Default is a nullable ushort, the same type as EnumerationSetEntryElement.Value.
 */
namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements
{
    using SolreTra.Tools.Useful.DataStructures;

    [ElementName("Enum")]
    [ElementParent(typeof(AttributeElement))]
    [ElementParent(typeof(OutputValueElement))]
    [ElementParent(typeof(InputValueElement))]
    class EnumElement : AnyDataTypeElement
    {
        [AttributeName("set")]
        public string Set { get; private set; }

        [AttributeName("default")]
        public ushort? Default { get; private set; }

        public EnumElement(GenericInterfaceElement parent, DomNode node)
            : base(parent, node)
        { }
    }
}
