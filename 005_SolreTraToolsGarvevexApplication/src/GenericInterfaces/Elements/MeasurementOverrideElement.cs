/*
 * Mirrors MeasurementElement's attributes for an override, minus units. The factory picks this
 * type for a "Measurement" node only when the parent is a FloatOverrideElement, since both types
 * share that element name.
 */
using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements
{
    [ElementName("Measurement")]
    [ElementParent(typeof(FloatOverrideElement))]
    internal class MeasurementOverrideElement : GenericInterfaceElement
    {
        [AttributeName("system")]
        public MeasurementSystem System { get; private set; }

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
        /// Absent attributes leave the nullable properties null, so unset values stay distinct from
        /// given ones.
        /// </summary>
        public MeasurementOverrideElement(GenericInterfaceElement parent, DomNode node) : base(parent, node) { }
    }
}
