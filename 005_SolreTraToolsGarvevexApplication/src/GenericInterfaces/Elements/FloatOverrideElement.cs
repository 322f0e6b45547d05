/*
 * Holds a Float override read from an override value or attribute node. The base constructor fills
 * the optional numeric limits from XML attributes and collects Measurement child nodes into a
 * private list, which callers read only through an iterator.
 */
using SolreTra.Tools.Useful.DataStructures;
using System.Collections.Generic;

namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements
{
    [ElementName("Float")]
    [ElementParent(typeof(OverrideValueElement))]
    [ElementParent(typeof(OverrideAttributeElement))]
    internal class FloatOverrideElement : OverrideAnyDataTypeElement
    {
        [AttributeName("covIncrement")]
        public float? CovIncrement { get; private set; }

        [AttributeName("default")]
        public float? Default { get; private set; }

        [AttributeName("displayPrecision")]
        public int? DisplayPrecision { get; private set; }

        [AttributeName("max")]
        public float? Maximum { get; private set; }

        [AttributeName("min")]
        public float? Minimum { get; private set; }

        /// <summary>
        /// Yields each item instead of returning the list, so callers cannot add to it or cast it
        /// back to the loaded list.
        /// </summary>
        public IEnumerable<MeasurementOverrideElement> Measurement
        {
            get
            {
                foreach (MeasurementOverrideElement item in measurement)
                {
                    yield return item;
                }
            }
        }

        [ChildElement]
        private List<MeasurementOverrideElement> measurement = new List<MeasurementOverrideElement>();

        public FloatOverrideElement(GenericInterfaceElement parent, DomNode node) : base(parent, node) { }
    }
}
