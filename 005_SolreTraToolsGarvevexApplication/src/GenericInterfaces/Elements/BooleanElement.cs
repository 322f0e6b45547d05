/*
 * Boolean data description usable under an attribute, an input value or an output value; Default
 * stays null until assigned, and TypeProperties.Update hands the element to a new
 * BooleanProperties.
 */
namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements
{
    using SolreTra.Tools.Useful.DataStructures;

    [ElementName("Boolean")]
    [ElementParent(typeof(AttributeElement))]
    [ElementParent(typeof(OutputValueElement))]
    [ElementParent(typeof(InputValueElement))]
    class BooleanElement : AnyDataTypeElement
    {
        [AttributeName("default")]
        public bool? Default { get; private set; }

        [AttributeName("set")]
        public string Set { get; private set; }

        public BooleanElement(GenericInterfaceElement parent, DomNode node)
            : base(parent, node)
        { }
    }
}
