/*
 * Float data description for attributes, input values and output values, holding optional limits,
 * default, units, display precision and change-of-value increment, plus children for individual
 * measurement systems.
 */
namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements
{
    using System.Collections.Generic;
    using SolreTra.Tools.Useful.DataStructures;

    [ElementName("Float")]
    [ElementParent(typeof(AttributeElement))]
    [ElementParent(typeof(OutputValueElement))]
    [ElementParent(typeof(InputValueElement))]
    class FloatElement : AnyDataTypeElement
    {
        [AttributeName("covIncrement")]
        public float? CovIncrement { get; private set; }

        [AttributeName("default")]
        public float? Default { get; private set; }

        /// <summary>
        /// Once carried into FloatProperties, PointAttributeModel.GetDisplayPrecision turns this
        /// value into 6 minus it, so a precision of 2 becomes 4.
        /// </summary>
        [AttributeName("displayPrecision")]
        public int? DisplayPrecision { get; private set; }

        [AttributeName("max")]
        public float? Maximum { get; private set; }

        [AttributeName("min")]
        public float? Minimum { get; private set; }

        [AttributeName("units")]
        public ushort? Units { get; private set; }

        /// <summary>
        /// TypeProperties.Update first fills the Imperial and Metric entries from the attributes
        /// above, then applies each measurement child to the entry for its own system.
        /// </summary>
        [ChildElement]
        private List<MeasurementElement> measurement = new List<MeasurementElement>();

        public IEnumerable<MeasurementElement> Measurement
        {
            get
            {
                foreach (var item in measurement)
                {
                    yield return item;
                }
            }
        }

        public FloatElement(GenericInterfaceElement parent, DomNode node)
            : base(parent, node)
        { }
    }
}
