/*
 * Override form of the Boolean data element, found under override values and attributes; it
 * carries only a nullable default, which TypeProperties.Update applies onto an existing
 * BooleanProperties.
 */
namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements
{
    using System;
    using SolreTra.Tools.Useful.DataStructures;

    [ElementName("Boolean")]
    [ElementParent(typeof(OverrideValueElement))]
    [ElementParent(typeof(OverrideAttributeElement))]
    class BooleanOverrideElement : OverrideAnyDataTypeElement
    {
        [AttributeName("default")]
        public bool? Default { get; private set; }

        public BooleanOverrideElement(GenericInterfaceElement parent, DomNode node)
            : base(parent, node)
        { }
    }
}
