/*
 * Models one point override in a preset: a ref attribute, every Attribute child collected into a
 * list, and at most one Value child.
 */
using SolreTra.Tools.Useful.DataStructures;
using SolreTra.Tools.Useful.Extensions;
using System.Collections.Generic;

namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements
{
    /// <summary>
    /// Represents the override of a whole point within a preset.
    /// </summary>
    [ElementName("Point")]
    [ElementParent(typeof(PresetElement))]
    internal class PointOverrideElement : GenericInterfaceElement
    {
        [AttributeName("ref")]
        public string Reference { get; private set; }

        /// <summary>
        /// Exposes the list through an iterator, so callers can read the loaded attributes but
        /// cannot change the list.
        /// </summary>
        public IEnumerable<OverrideAttributeElement> Attributes
        {
            get
            {
                foreach (OverrideAttributeElement item in attributes)
                {
                    yield return item;
                }
            }
        }

        /// <summary>
        /// The base constructor replaces this empty list with a list of all matching Attribute
        /// nodes, which is empty when none exist.
        /// </summary>
        [ChildElement]
        private List<OverrideAttributeElement> attributes = new List<OverrideAttributeElement>();

        [ChildElement]
        public OverrideValueElement Value { get; private set; }

        public PointOverrideElement(GenericInterfaceElement parent, DomNode node) : base(parent, node) { }
    }
}
