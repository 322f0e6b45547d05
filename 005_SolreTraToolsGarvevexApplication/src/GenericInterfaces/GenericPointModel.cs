/*
 * Abstract base for generic-interface point templates, implemented by input and output point
 * models. Subclasses supply the element-backed values such as class, instance, data type, type
 * properties and attributes. The base fixes DeviceType and Number to null, PreferredModules to
 * empty and Signals to one combined flag value. For analog points it derives a display precision
 * and a COV increment from the float type properties of a measurement system, and PadPrefix shapes
 * the prefixes used to build default point names.
 */
using SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Useful.Collections;
using SolreTra.Tools.Useful.Extensions;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces
{
    /// <summary>
    /// A class that represents a point template in an generic interface.
    /// </summary>
    public abstract class GenericPointModel : IIOPortModel
    {
        /// <summary>
        /// The default matching dictionary for finding display precisions for common covincrements.
        /// </summary>
        internal static readonly Dictionary<DisplayPrecisionSet, float> CovIncrementsFromDisplayPrecision = new Dictionary<DisplayPrecisionSet, float>()
        {
            { DisplayPrecisionSet.PrecisionSix, 0.0000005f },
            { DisplayPrecisionSet.PrecisionFive, 0.000005f },
            { DisplayPrecisionSet.PrecisionFour, 0.00005f },
            { DisplayPrecisionSet.PrecisionThree, 0.0005f },
            { DisplayPrecisionSet.PrecisionTwo, 0.005f },
            { DisplayPrecisionSet.PrecisionOne, 0.05f },
            { DisplayPrecisionSet.Zero, 0.5f },
            { DisplayPrecisionSet.MinusOne, 5f },
            { DisplayPrecisionSet.MinusTwo, 50f },
            { DisplayPrecisionSet.MinusThree, 500f },
            { DisplayPrecisionSet.MinusFour, 5000f },
            { DisplayPrecisionSet.MinusFive, 50000f },
            { DisplayPrecisionSet.MinusSix, 500000f }
        };
        /// <summary>
        /// The point template element that is the back end of the model.
        /// </summary>
        internal PointsPrototypeElement Element { get; }
        /// <inheritdoc/>
        public abstract ushort Class { get; }
        /// <inheritdoc/>
        public abstract uint Instance { get; }
        /// <inheritdoc/>
        public abstract string Id { get; }
        /// <inheritdoc/>
        public abstract string Description { get; }
        /// <inheritdoc/>
        public abstract ushort UpdateRate { get; }
        /// <inheritdoc/>
        public abstract AttributeSet? Property { get; }
        /// <inheritdoc/>
        public abstract PortDataTypeSet DataType { get; }
        /// <inheritdoc/>
        public abstract AttributeOwnershipType OwnershipType { get; }
        /// <inheritdoc/>
        public abstract bool ReinforceWrites { get; }
        /// <inheritdoc/>
        public abstract AttributeWriteStrategy WriteStrategy { get; }
        /// <inheritdoc/>
        public abstract string Name { get; }
        /// <inheritdoc/>
        public string DeviceType => null;
        /// <inheritdoc/>
        public int? Number => null;
        /// <inheritdoc/>
        public IEnumerable<string> PreferredModules => Enumerable.Empty<string>();
        /// <inheritdoc/>
        public IEnumerable<SignalSet> Signals
        {
            // An iterator that yields exactly one value, the same six flags combined for every
            // point.
            get
            {
                // The flags are OR'd into a single value instead of being yielded one at a time.
                yield return
                    SignalSet.KitControlIndicator |
                    SignalSet.ReadWrite |
                    SignalSet.FamilyMember |
                    SignalSet.Visible |
                    SignalSet.VirtualPoint |
                    SignalSet.VisibleIfUsed;
            }
        }
        /// <inheritdoc/>
        public abstract IOPortTypeSet Type { get; }
        /// <inheritdoc/>
        public abstract string DefaultPointName { get; }
        /// <inheritdoc/>
        public abstract float? GetMaxValue(MeasurementSystem measurementSystem);
        /// <inheritdoc/>
        public abstract float? GetMinValue(MeasurementSystem measurementSystem);
        /// <inheritdoc/>
        public abstract float? GetDefaultValue(MeasurementSystem measurementSystem);
        /// <inheritdoc/>
        public DisplayPrecisionSet? GetDisplayPrecision(MeasurementSystem measurementSystem) => DataType == PortDataTypeSet.AnalogPortDataType ? (TypeProperties[measurementSystem] as FloatProperties).DisplayPrecision is int displayPrec ? (DisplayPrecisionSet?)(DisplayPrecisionSet)(ushort)(6 - displayPrec) : null : null;
        /// <inheritdoc/>
        public float? GetCovIncrement(MeasurementSystem measurementSystem)
        {
            // Only analog points have a COV increment; every other data type falls through to
            // null.
            if (DataType == PortDataTypeSet.AnalogPortDataType)
            {
                // For analog points the entry is expected to be FloatProperties.
                var covIncrement = (TypeProperties[measurementSystem] as FloatProperties).CovIncrement;
                // An explicit increment in the type properties takes precedence over the value
                // derived from display precision.
                if (covIncrement != null)
                    return covIncrement;
                // GetDisplayPrecision turns the stored precision p into the enum value 6 - p; for
                // example, 2 becomes 4. It returns null when no precision is stored.
                var displayPrecision = GetDisplayPrecision(measurementSystem);
                if (displayPrecision != null)
                {
                    // Table values step by factors of ten, from 0.0000005 for PrecisionSix through
                    // 0.005 for PrecisionTwo and 0.5 for Zero up to 500000 for MinusSix.
                    if (CovIncrementsFromDisplayPrecision.TryGetValue(displayPrecision.Value, out float defaultValue))
                        return defaultValue;
                    // A precision whose computed enum value has no entry among the 13 in the table
                    // throws instead of returning null.
                    throw new Exception("Unexpected display precision. Unable to determine the COV increment.");
                }
            }
            // Reached for non-analog points and for analog points that have neither a COV
            // increment nor a display precision.
            return null;
        }
        /// <inheritdoc/>
        public abstract IOneToOneReadOnlyDictionary<MeasurementSystem, TypeProperties> TypeProperties { get; }
        /// <inheritdoc/>
        public abstract IEnumerable<PointAttributeModel> Attributes { get; }
        /// <inheritdoc/>
        public abstract DataTypeSet TargetAttributeDataType { get; }
        /// <summary>
        /// Internal, so only this assembly can derive new point kinds.
        /// </summary>
        internal GenericPointModel(PointsPrototypeElement element)
        {
            // Subclasses pass their own element here and also keep a typed reference to it.
            Element = element;
        }
        /// <summary>
        /// Returns whether a prefix should have a trailing dash or space size block.
        /// </summary>
        /// <param name="prefix">The prefix that needs to be decorated.</param>
        /// <returns>The decorated point name.</returns>
        protected string PadPrefix(string prefix)
            => ((string.IsNullOrEmpty(prefix)) ? "" : (prefix[prefix.Length - 1] == '-') ? prefix : $"{prefix} ");
    }
}
