/*
 * Describes one measurement system's settings under a float element. Nullable properties stay null
 * when their attribute is absent, and a present value is parsed with the converter for the
 * underlying type.
 */
using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements
{
    [ElementName("Measurement")]
    [ElementParent(typeof(FloatElement))]
    internal class MeasurementElement : GenericInterfaceElement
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
        /// Unlike the other nullable properties, Units starts at 95 and keeps that value when no
        /// units attribute is given.
        /// </summary>
        [AttributeName("units")]
        public ushort? Units { get; private set; } = 95;

        public MeasurementElement(GenericInterfaceElement parent, DomNode node) : base(parent, node) { }
    }
}
