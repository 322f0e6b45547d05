/*
 * Element named Prefix under ModelNameElement; its text content is exposed as Value through a
 * private setter.
 */
using System;
using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements {
    [ElementName("Prefix")]
    [ElementParent(typeof(ModelNameElement))]
    internal class PrefixElement : GenericInterfaceElement {
        [Content]
        public String Value { get; private set; }

        public PrefixElement(GenericInterfaceElement parent, DomNode node) : base(parent, node) { }
    }
}
