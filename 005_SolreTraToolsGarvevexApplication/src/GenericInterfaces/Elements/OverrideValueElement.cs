/*
 * Wraps the value of a point override. Its Data child is the first node matching any override data
 * type, and a "Value" node becomes this type only under PointOverrideElement.
 */
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements
{
    /// <summary>
    /// Represents the value for a point override element.
    /// </summary>
    [ElementName("Value")]
    [ElementParent(typeof(PointOverrideElement))]
    internal class OverrideValueElement : GenericInterfaceElement
    {
        [ChildElement]
        public OverrideAnyDataTypeElement Data { get; private set; }

        public OverrideValueElement(GenericInterfaceElement parent, DomNode node) : base(parent, node) { }
    }
}
