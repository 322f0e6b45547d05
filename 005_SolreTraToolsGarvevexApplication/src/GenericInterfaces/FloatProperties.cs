/*
 * Holds the float settings of a point for one measurement system: COV increment, default, display
 * precision, maximum, minimum and units. A point model first fills it from a FloatElement or a
 * MeasurementElement, then overlays it with override elements. Updating from a FloatElement copies
 * every field, null values included. The other three Update overloads change a field only when the
 * source value is non-null. Copy returns a separate instance, so a model copied from another can
 * be overridden without changing the source.
 */
using SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements;
using SolreTra.Tools.Useful.Collections;

namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces
{
    internal class FloatProperties : TypeProperties
    {
        public float? CovIncrement { get; private set; }

        public float? Default { get; private set; }

        public int? DisplayPrecision { get; private set; }

        public float? Maximum { get; private set; }

        public float? Minimum { get; private set; }

        public ushort? Units { get; private set; }

        public FloatProperties() { }

        /// <summary>
        /// All six members are nullable value types, so this copy shares no state with the source.
        /// </summary>
        public FloatProperties(FloatProperties floatProperties)
        {
            CovIncrement = floatProperties.CovIncrement;
            Default = floatProperties.Default;
            DisplayPrecision = floatProperties.DisplayPrecision;
            Maximum = floatProperties.Maximum;
            Minimum = floatProperties.Minimum;
            Units = floatProperties.Units;
        }

        /// <summary>
        /// This is a full load rather than an overlay. A null in the element clears the stored
        /// value; for example, Maximum 100 becomes null if floatElement.Maximum is null. Units is
        /// the exception and keeps its old value when the element's Units is null.
        /// </summary>
        internal void Update(FloatElement floatElement)
        {
            CovIncrement = floatElement.CovIncrement;
            Default = floatElement.Default;
            DisplayPrecision = floatElement.DisplayPrecision;
            Maximum = floatElement.Maximum;
            Minimum = floatElement.Minimum;
            if (floatElement.Units != null)
            {
                Units = (ushort)floatElement.Units;
            }
        }

        /// <summary>
        /// This overlay leaves Units untouched. Example: with Minimum 0 and Maximum 100 stored, an
        /// override carrying only Maximum 50 gives Minimum 0 and Maximum 50.
        /// </summary>
        internal void Update(FloatOverrideElement floatOverrideElement)
        {
            if (floatOverrideElement.CovIncrement != null)
            {
                CovIncrement = floatOverrideElement.CovIncrement;
            }

            if (floatOverrideElement.Default != null)
            {
                Default = (float)floatOverrideElement.Default;
            }

            if (floatOverrideElement.DisplayPrecision != null)
            {
                DisplayPrecision = (int)floatOverrideElement.DisplayPrecision;
            }

            if (floatOverrideElement.Maximum != null)
            {
                Maximum = floatOverrideElement.Maximum;
            }

            if (floatOverrideElement.Minimum != null)
            {
                Minimum = floatOverrideElement.Minimum;
            }
        }

        /// <summary>
        /// This overlay works like the float override, but it can also set Units when the element
        /// supplies one.
        /// </summary>
        internal void Update(MeasurementElement measurementElement)
        {
            if (measurementElement.CovIncrement != null)
            {
                CovIncrement = measurementElement.CovIncrement;
            }

            if (measurementElement.Default != null)
            {
                Default = (float)measurementElement.Default;
            }

            if (measurementElement.DisplayPrecision != null)
            {
                DisplayPrecision = (int)measurementElement.DisplayPrecision;
            }

            if (measurementElement.Maximum != null)
            {
                Maximum = measurementElement.Maximum;
            }

            if (measurementElement.Minimum != null)
            {
                Minimum = measurementElement.Minimum;
            }

            if (measurementElement.Units != null)
            {
                Units = (ushort)measurementElement.Units;
            }
        }

        /// <summary>
        /// Like the float override, this overlay never changes Units.
        /// </summary>
        internal void Update(MeasurementOverrideElement measurementOverrideElement)
        {
            if (measurementOverrideElement.CovIncrement != null)
            {
                CovIncrement = measurementOverrideElement.CovIncrement;
            }

            if (measurementOverrideElement.Default != null)
            {
                Default = (float)measurementOverrideElement.Default;
            }

            if (measurementOverrideElement.DisplayPrecision != null)
            {
                DisplayPrecision = (int)measurementOverrideElement.DisplayPrecision;
            }

            if (measurementOverrideElement.Maximum != null)
            {
                Maximum = measurementOverrideElement.Maximum;
            }

            if (measurementOverrideElement.Minimum != null)
            {
                Minimum = measurementOverrideElement.Minimum;
            }
        }

        /// <summary>
        /// GenericInputPointModel's copy constructor calls this for each measurement system before
        /// an override is applied.
        /// </summary>
        public override TypeProperties Copy()
        {
            return new FloatProperties(this);
        }
    }
}
