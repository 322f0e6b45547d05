/*
 * Wraps one output element of a generic interface as an output point template. Most members read
 * straight through to the element, the data type is chosen from the concrete type of
 * Element.Value.Value, and the update rate and point-name prefix fall back to the parent
 * PointsElement. The internal constructor fills the per-measurement-system type properties and
 * builds one PointAttributeModel for each override attribute, looked up by reference in the
 * attribute dictionary that GenericInterfaceModel builds from its definitions. The copy
 * constructor gives a new model its own type-property dictionary and attribute list, which
 * GenericOutputPointOverrideModel then changes with preset overrides. Minimum, maximum and default
 * values exist only for analog points.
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
    /// A class that represents the analog output point's object in the default interface.
    /// </summary>
    public class GenericOutputPointModel : GenericPointModel
    {
        /// <summary>
        /// The output element that the model represents.
        /// </summary>
        private OutputElement Element { get; }
        /// <inheritdoc/>
        public override IOneToOneReadOnlyDictionary<MeasurementSystem, TypeProperties> TypeProperties => typeProps.AsReadOnly();
        /// <summary>
        /// The attributes of the point.
        /// </summary>
        public override IEnumerable<PointAttributeModel> Attributes => attributes.Wrap();
        /// <inheritdoc/>
        public override AttributeSet? Property => (AttributeSet)(ushort)Element.Value.Property;
        /// <summary>
        /// Maps the kind of value element to the port data type: float is analog, enum is
        /// multi-state and boolean is binary.
        /// </summary>
        public override PortDataTypeSet DataType
        {
            get
            {
                // GetMaxValue, GetMinValue, GetDefaultValue, GetDisplayPrecision and
                // GetCovIncrement all read this property first, so a value element of any other
                // type makes them throw as well.
                if (Element.Value.Value is FloatElement)
                    return PortDataTypeSet.AnalogPortDataType;
                else if (Element.Value.Value is EnumElement)
                    return PortDataTypeSet.MultiStatePortDataType;
                else if (Element.Value.Value is BooleanElement)
                    return PortDataTypeSet.BinaryPortDataType;
                // Reached only when the value element is none of the three known kinds.
                throw new Exception("Unable to determine the input point's data type.");
            }
        }
        /// <summary>
        /// Uses the same three-way split as DataType, so the two properties must stay in step:
        /// float gives RealData, enum gives EnumData and boolean gives BooleanData.
        /// </summary>
        public override DataTypeSet TargetAttributeDataType
        {
            get
            {
                // Checked in the same order as DataType.
                if (Element.Value.Value is FloatElement)
                    return DataTypeSet.RealData;
                if (Element.Value.Value is EnumElement)
                    return DataTypeSet.EnumData;
                if (Element.Value.Value is BooleanElement)
                    return DataTypeSet.BooleanData;
                // Thrown for a value element that is none of the three kinds.
                throw new Exception("Unable to determine the input point's data type.");
            }
        }
        /// <inheritdoc/>
        public override string Name => Element.Name;
        /// <inheritdoc/>
        public override IOPortTypeSet Type => IOPortTypeSet.Output;
        /// <inheritdoc/>
        public override ushort Class => Element.Class;
        /// <inheritdoc/>
        public override uint Instance => Element.Instance;
        /// <inheritdoc/>
        public override string Id => Element.Id;
        /// <inheritdoc/>
        public override string Description => Element.Description;
        /// <inheritdoc/>
        public override ushort UpdateRate => Element.UpdateRate ?? (Element.Parent as PointsElement).UpdateRate;
        /// <inheritdoc/>
        public override AttributeOwnershipType OwnershipType => Element.Value.Type;
        /// <inheritdoc/>
        public override bool ReinforceWrites => Element.Value.ReinforceWrite;
        /// <inheritdoc/>
        public override AttributeWriteStrategy WriteStrategy => Element.Value.WriteStrategy;
        /// <inheritdoc/>
        public override string DefaultPointName => PadPrefix((Element.Parent as PointsElement).DefaultPrefix) + Name;
        /// <inheritdoc/>
        public override float? GetMaxValue(MeasurementSystem measurementSystem) => DataType == PortDataTypeSet.AnalogPortDataType ? (TypeProperties[measurementSystem] as FloatProperties).Maximum is float ret ? (float?)ret : null : null;
        /// <inheritdoc/>
        public override float? GetMinValue(MeasurementSystem measurementSystem) => DataType == PortDataTypeSet.AnalogPortDataType ? (TypeProperties[measurementSystem] as FloatProperties).Minimum is float ret ? (float?)ret : null : null;
        /// <inheritdoc/>
        public override float? GetDefaultValue(MeasurementSystem measurementSystem) => DataType == PortDataTypeSet.AnalogPortDataType ? (TypeProperties[measurementSystem] as FloatProperties).Default : null;
        /// <summary>
        /// The type properties of the associated value.
        /// </summary>
        protected OneToOneDictionary<MeasurementSystem, TypeProperties> typeProps = new OneToOneDictionary<MeasurementSystem, TypeProperties>();
        /// <summary>
        /// The list of attributes associated with the point.
        /// </summary>
        protected List<PointAttributeModel> attributes = new List<PointAttributeModel>();
        /// <summary>
        /// The constructor used to create an instance from an output element.
        /// </summary>
        /// <param name="outputElement">The output element that the model represents.</param>
        /// <param name="attributeElements">The attribute elements associated with the output element.</param>
        internal GenericOutputPointModel(OutputElement outputElement, IOneToOneReadOnlyDictionary<string, AttributeElement> attributeElements) : base(outputElement)
        {
            // The base class keeps the same element as a PointsPrototypeElement; this typed
            // reference gives access to the output-specific members.
            Element = outputElement;
            // Fills typeProps from the value element; these entries back TypeProperties and the
            // Get*Value methods, which index them by measurement system.
            GenericInterfaces.TypeProperties.Update(typeProps, outputElement.Value.Value);
            // Each override attribute on the output becomes one PointAttributeModel, in the
            // element's order.
            foreach (OverrideAttributeElement overrideAttrElement in outputElement.Attributes)
            {
                var attrReference = overrideAttrElement.Reference;
                // The reference must name an attribute definition Id, since that is the key used
                // when the dictionary is built.
                var attrElement = attributeElements[attrReference];
                // Passing this links each attribute model to the point that owns it.
                attributes.Add(new PointAttributeModel(attrElement, overrideAttrElement, this));
            }
        }
        /// <summary>
        /// The copy constructor.
        /// </summary>
        /// <param name="genericOutputPointModel">The model to copy.</param>
        public GenericOutputPointModel(GenericOutputPointModel genericOutputPointModel) : base(genericOutputPointModel.Element)
        {
            // Shares the same output element as the source; only the collections below are new.
            Element = genericOutputPointModel.Element;
            // Copies every entry into this instance's own dictionary, so a later
            // TypeProperties.Update here changes only this model's table.
            foreach (var prop in genericOutputPointModel.typeProps)
                typeProps.Add(prop.Key, prop.Value);
            // Each attribute is added through Copy, so updates made by an override model go to
            // this model's list.
            foreach (var attr in genericOutputPointModel.Attributes)
                attributes.Add(attr.Copy());
        }
        /// <inheritdoc/>
        public override string ToString()
            => Name;
    }
}
