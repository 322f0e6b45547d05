/*
 * Builds the runtime model of one point attribute from its definition element and an override
 * element. The constructor copies identity and write settings, then runs TypeProperties.Update on
 * the definition's data and afterwards on the override's data, so the typeProps table holds the
 * definition's values refined by the override. The getters read that table by measurement system
 * and return null for non-analog data. Copy gives a new table of copied entries, while the element
 * references stay shared.
 */
namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces
{
    using Constants;
    using Elements;
    using System;
    using System.Collections.Generic;
    using SolreTra.Tools.Useful.Collections;

    public class PointAttributeModel
    {
        public string Id { get; }
        public string Name { get; }
        public AttributeSet? Property { get; }
        public bool ReinforceWrites { get; }
        public AttributeOwnershipType OwnershipType { get; }
        public AttributeWriteStrategy WriteStrategy { get; }

        public DataTypeSet TargetAttributeDataType
        {
            get
            {
                // Float maps to Float, Enum to Multistate and Boolean to Boolean; any other Data,
                // including null because an is test fails on null, throws.
                if (Element.Data is FloatElement)
                return DataTypeSet.Float;
                return !(Element.Data is EnumElement) ? !(Element.Data is BooleanElement) ? throw new Exception("Unable to determine the input point's data type.") : DataTypeSet.Boolean : DataTypeSet.Multistate;
            }
        }

        internal AttributeElement Element { get; }
        internal OverrideAttributeElement OverrideElement { get; }
        /// <summary>
        /// Keyed by MeasurementSystem: Float data fills Imperial and Metric, while Enum and Boolean
        /// data fill None, so lookups must use a key that fits the data type.
        /// </summary>
        internal OneToOneDictionary<MeasurementSystem, TypeProperties> typeProps = new OneToOneDictionary<MeasurementSystem, TypeProperties>(null, (IEqualityComparer<TypeProperties>) null);

        public IOneToOneReadOnlyDictionary<MeasurementSystem, TypeProperties> TypeProperties
        {
            get
            {
                return this.typeProps.AsReadOnly();
            }
        }
        public PortDataTypeSet DataType
        {
            get
            {
                // Same decision as TargetAttributeDataType but into PortDataTypeSet; every getter
                // below calls it first, so unknown data makes them throw as well.
                if (Element.Data is FloatElement)
                return PortDataTypeSet.Analog;
                return !(Element.Data is EnumElement) ? !(Element.Data is BooleanElement) ? throw new Exception("Unable to determine the input point's data type.") : PortDataTypeSet.Boolean : PortDataTypeSet.Enum;
            }
        }

        public DisplayPrecisionSet? GetDisplayPrecision(MeasurementSystem measurementSystem)
        {
            // Only analog data whose entry for the system is a FloatProperties with a precision
            // set yields a value; every other case returns an empty nullable.
            if (this.DataType == PortDataTypeSet.Analog && this.TypeProperties[measurementSystem] is FloatProperties floatProperties && floatProperties.DisplayPrecision.HasValue)
            {
                int displayPrecision = floatProperties.DisplayPrecision.Value;
                // The precision is subtracted from 6 and cast through ushort, so a precision of 2
                // gives DisplayPrecisionSet value 4.
                return new DisplayPrecisionSet?((DisplayPrecisionSet)(ushort)(6 - displayPrecision));
            }

            return new DisplayPrecisionSet?();
        }

        public float? GetCovIncrement(MeasurementSystem measurementSystem)
        {
            if (DataType != PortDataTypeSet.Analog)
            {
                return new float?();
            }

            if (!(TypeProperties[measurementSystem] is FloatProperties floatProperties))
            {
                return new float?();
            }

            if (floatProperties.CovIncrement.HasValue)
            {
                float? covIncrement = floatProperties.CovIncrement;
                if (covIncrement.HasValue)
                {
                    covIncrement = floatProperties.CovIncrement;
                    return new float?(covIncrement.Value);
                }
            }

            // Without an explicit increment, the display precision is looked up in
            // GenericPointModel.CovIncrementsFromDisplayPrecision; a precision missing from that
            // table throws, while no precision at all returns null.
            if (GetDisplayPrecision(measurementSystem).HasValue)
            {
                if (GenericPointModel.CovIncrementsFromDisplayPrecision.TryGetValue(GetDisplayPrecision(measurementSystem).Value, out var increment))
                {
                    return new float?(increment);
                }

                throw new Exception("Unexpected display precision. Unable to determine the COV increment.");
            }

            return new float?();
        }

        /// <summary>
        /// Returns null for non-analog data, for an entry that is not FloatProperties, or for an
        /// unset limit; GetMinValue and GetUnits make the same three checks.
        /// </summary>
        public float? GetMaxValue(MeasurementSystem measurementSystem)
        {
            if (DataType != PortDataTypeSet.Analog)
            {
                return new float?();
            }

            if (!(TypeProperties[measurementSystem] is FloatProperties floatProperties))
            {
                return new float?();
            }

            if (floatProperties.Maximum.HasValue)
            {
                float? maximum = floatProperties.Maximum;
                return new float?(maximum.Value);
            }

            return new float?();
        }

        public float? GetMinValue(MeasurementSystem measurementSystem)
        {
            if (DataType != PortDataTypeSet.Analog)
            {
                return new float?();
            }

            if (!(TypeProperties[measurementSystem] is FloatProperties floatProperties))
            {
                return new float?();
            }

            if (floatProperties.Minimum.HasValue)
            {
                float? minimum = floatProperties.Minimum;
                return new float?(minimum.Value);
            }

            return new float?();
        }

        public ushort? GetUnits(MeasurementSystem measurementSystem)
        {
            if (DataType != PortDataTypeSet.Analog)
            {
                return new ushort?();
            }

            if (!(TypeProperties[measurementSystem] is FloatProperties floatProperties))
            {
                return new ushort?();
            }

            if (floatProperties.Units.HasValue)
            {
                ushort? units = floatProperties.Units;
                return new ushort?(units.Value);
            }

            return new ushort?();
        }

        public float? GetDefaultValue(MeasurementSystem measurementSystem)
        {
            // Unlike the other getters this uses a direct cast, so for analog data the entry for
            // the system must be a FloatProperties or the cast throws.
            return DataType != PortDataTypeSet.Analog ? new float?() : ((FloatProperties)TypeProperties[measurementSystem]).Default;
        }

        internal PointAttributeModel(AttributeElement attributeDefinition, OverrideAttributeElement attributeOverride, GenericPointModel parentPointModel)
        {
            Element = attributeDefinition;
            OverrideElement = attributeOverride;
            // The parent point's id and a # prefix the attribute id, so point P1 with attribute a2
            // gives P1#a2.
            Id = parentPointModel.Id + "#" + attributeDefinition.Id;
            Name = attributeDefinition.Name;
            // The uint is narrowed to ushort before becoming AttributeSet; with the default of 85
            // the result is AttributeSet value 85.
            Property = new AttributeSet?((AttributeSet)(ushort)attributeDefinition.Property);
            ReinforceWrites = attributeDefinition.ReinforceWrite;
            OwnershipType = attributeDefinition.Type;
            WriteStrategy = attributeDefinition.WriteStrategy;
            // Order matters: the definition creates the entries and the override then updates them
            // in place; attributeOverride must not be null, but a null Data on it changes nothing.
            GenericInterfaces.TypeProperties.Update(this.typeProps, attributeDefinition.Data);
            GenericInterfaces.TypeProperties.Update(this.typeProps, attributeOverride.Data);
        }

        public PointAttributeModel(PointAttributeModel pointAttributeModel)
        {
            Element = pointAttributeModel.Element;
            OverrideElement = pointAttributeModel.OverrideElement;
            Id = pointAttributeModel.Id;
            Name = pointAttributeModel.Name;
            Property = pointAttributeModel.Property;
            ReinforceWrites = pointAttributeModel.ReinforceWrites;
            OwnershipType = pointAttributeModel.OwnershipType;
            WriteStrategy = pointAttributeModel.WriteStrategy;

            // Each entry goes through Copy() before it is added to this model's own dictionary, so
            // the two models do not share a table.
            foreach (var kvp in pointAttributeModel.typeProps)
            {
                this.typeProps.Add(kvp.Key, kvp.Value.Copy());
            }
        }

        public PointAttributeModel Copy()
        {
            return new PointAttributeModel(this);
        }

        /// <summary>
        /// Applies a further override over the current table; entries of the matching type must
        /// already exist, which the constructor provides.
        /// </summary>
        internal void Update(OverrideAttributeElement attribute)
        {
            GenericInterfaces.TypeProperties.Update(typeProps, attribute.Data);
        }
    }
}
