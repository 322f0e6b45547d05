using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Extensions;
using System;

namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements
{
    /// <summary>
    /// Represents an attribute for an override element -- not to be confused with PointOverrideElement which
    /// represents the whole point.
    /// </summary>
    [ElementName("Attribute")]
    [ElementParent(typeof(PointOverrideElement))]
    [ElementParent(typeof(InputElement))]
    [ElementParent(typeof(OutputElement))]
    internal class OverrideAttributeElement : GenericInterfaceElement
    {
        [AttributeName("ref")]
        public string Reference { get; private set; }

        /// <summary>
        /// If several data nodes are present, only the first one found in placeholder order is
        /// kept.
        /// </summary>
        [ChildElement]
        public OverrideAnyDataTypeElement Data { get; private set; }

        public OverrideAttributeElement(GenericInterfaceElement parent, DomNode node) : base(parent, node) { }
    }
}
