/*
 * Builds the input point model from an InputElement in two steps. First, it fills type properties
 * per measurement system from the element's value. Then it builds one PointAttributeModel for each
 * override attribute, looking each reference up in a shared dictionary of attribute elements. The
 * port data type and target data type depend on the runtime type of the value element. Min, max
 * and default apply only to analog inputs. The copy constructor deep-copies type properties and
 * attributes, so a subclass can overlay its own changes on the copy.
 */
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Useful;
using SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements;
using SolreTra.Tools.Useful.Collections;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces
{
    public class GenericInputPointModel : GenericPointModel
    {
        /// <summary>
        /// The copy constructor shares this reference with the source model rather than cloning it.
        /// </summary>
        private InputElement Element { get; } // Original core model from which this object is derived

        /// <summary>
        /// Callers get a read-only view; subclasses change the protected typeProps field directly.
        /// </summary>
        public override IOneToOneReadOnlyDictionary<MeasurementSystem, TypeProperties> TypeProperties
        { get { return typeProps.AsReadOnly(); } }

        public override IEnumerable<PointAttributeModel> Attributes
        { get { return attributes.Wrap(); } }

        /// <summary>
        /// The raw property value is narrowed to ushort before it is cast to AttributeSet.
        /// </summary>
        public override AttributeSet? Property
        { get { return (AttributeSet)(ushort)Element.Value.Property; } }

        /// <summary>
        /// The choice follows the value element's runtime type: FloatElement gives AnalogInput,
        /// EnumElement gives BinaryInput, and BooleanElement gives BinaryOutput. Any other type
        /// throws, and so does every caller such as GetMaxValue.
        /// </summary>
        public override PortDataTypeSet DataType
        {
            get
            {
                if (Element.Value.Value is FloatElement)
                {
                    return PortDataTypeSet.AnalogInput;
                }
                if (Element.Value.Value is EnumElement)
                {
                    return PortDataTypeSet.BinaryInput;
                }
                else if (Element.Value.Value is BooleanElement)
                {
                    return PortDataTypeSet.BinaryOutput;
                }
                else
                {
                    throw new System.Exception("Unable to determine the input point's port data type.");
                }
            }
        }

        /// <summary>
        /// This uses the same type test as DataType: FloatElement maps to Real, EnumElement to
        /// State and BooleanElement to Bool.
        /// </summary>
        public override DataTypeSet TargetAttributeDataType
        {
            get
            {
                if (Element.Value.Value is FloatElement)
                {
                    return DataTypeSet.Real;
                }
                if (Element.Value.Value is EnumElement)
                {
                    return DataTypeSet.State;
                }
                else if (Element.Value.Value is BooleanElement)
                {
                    return DataTypeSet.Bool;
                }
                else
                {
                    throw new System.Exception("Unable to determine the input point's data type.");
                }
            }
        }

        public override string Name { get { return Element.Name; } }

        public override IOPortTypeSet Type { get { return IOPortTypeSet.AI; } }

        public override ushort Class { get { return Element.Class; } }

        public override uint Instance { get { return Element.Instance; } }

        public override string Id { get { return Element.Id; } }

        public override string Description { get { return Element.Description; } }

        /// <summary>
        /// Falls back to the parent PointsElement's rate when the element has none. Example: a null
        /// own rate under a parent rate of 30 gives 30.
        /// </summary>
        public override ushort UpdateRate { get { return Element.UpdateRate ?? (Element.Parent as PointsElement).UpdateRate; } }

        public override AttributeOwnershipType OwnershipType { get { return Element.Value.Type; } }

        public override bool ReinforceWrites { get { return Element.Value.ReinforceWrite; } }

        public override AttributeWriteStrategy WriteStrategy { get { return Element.Value.WriteStrategy; } }

        /// <summary>
        /// The parent PointsElement's DefaultPrefix goes through PadPrefix and is placed before
        /// Name.
        /// </summary>
        public override string DefaultPointName { get { return PadPrefix((Element.Parent as PointsElement).DefaultPrefix) + Name; } }

        /// <summary>
        /// Returns null for non-analog points and when no maximum is set for that measurement
        /// system; for analog points the stored entry is read as FloatProperties.
        /// </summary>
        public override float? GetMaxValue(MeasurementSystem measurementSystem)
        {
            if (DataType == PortDataTypeSet.AnalogInput)
            {
                FloatProperties floatProperties = TypeProperties[measurementSystem] as FloatProperties;
                if (floatProperties.Maximum != null)
                {
                    return (float)floatProperties.Maximum;
                }
            }
            return null;
        }

        /// <summary>
        /// Follows the same rules as GetMaxValue, using Minimum.
        /// </summary>
        public override float? GetMinValue(MeasurementSystem measurementSystem)
        {
            if (DataType == PortDataTypeSet.AnalogInput)
            {
                FloatProperties floatProperties = TypeProperties[measurementSystem] as FloatProperties;
                if (floatProperties.Minimum != null)
                {
                    return (float)floatProperties.Minimum;
                }
            }
            return null;
        }

        /// <summary>
        /// The stored Default is returned as is, so it can be null even for an analog point.
        /// </summary>
        public override float? GetDefaultValue(MeasurementSystem measurementSystem)
        {
            if (DataType == PortDataTypeSet.AnalogInput)
            {
                FloatProperties floatProperties = TypeProperties[measurementSystem] as FloatProperties;
                return floatProperties.Default;
            }
            return null;
        }

        /// <summary>
        /// This field is protected so GenericInputPointOverrideModel can overlay values after the
        /// base constructor has copied them.
        /// </summary>
        protected OneToOneDictionary<MeasurementSystem, TypeProperties> typeProps =
            new OneToOneDictionary<MeasurementSystem, TypeProperties>();

        protected List<PointAttributeModel> attributes =
            new List<PointAttributeModel>();

        /// <summary>
        /// Type properties are loaded before any attributes are built. Each override attribute's
        /// Reference must be a key in attributeElements.
        /// </summary>
        internal GenericInputPointModel(InputElement inputElement, IOneToOneReadOnlyDictionary<string, AttributeElement> attributeElements) : base(inputElement)
        {
            Element = inputElement;

            // Required attribute set (matches its own type and target attribute/port type)
            GenericInterfaces.TypeProperties.Update(typeProps, inputElement.Value.Value);

            // Optional attributes (attributes for which the target may be known by updates)
            foreach (OverrideAttributeElement overrideAttributeElement in inputElement.Attributes)
            {
                // Locate the Attribute corresponding to this point's attribute object
                string reference = overrideAttributeElement.Reference;
                AttributeElement attributeElement = attributeElements[reference];

                // This model is passed as the owner of each new attribute model.
                attributes.Add(new PointAttributeModel(attributeElement, overrideAttributeElement, this));
            }
        }

        /// <summary>
        /// The copy keeps the original Element but copies type properties and attributes, so later
        /// updates to the copy leave the source model unchanged.
        /// </summary>
        public GenericInputPointModel(GenericInputPointModel genericInputPointModel) : base(genericInputPointModel.Element)
        {
            Element = genericInputPointModel.Element;

            foreach (var measurementSystem in genericInputPointModel.typeProps.Keys)
            {
                // Copy yields a new instance per measurement system.
                typeProps[measurementSystem] = genericInputPointModel.typeProps[measurementSystem].Copy();
            }

            foreach (var pointAttributeModel in genericInputPointModel.Attributes)
            {
                attributes.Add(pointAttributeModel.Copy());
            }
        }

        public override string ToString()
        {
            return Name;
        }
    }
}
