/*
 * Creates a point object for one extension attribute of a point, records it in a child device's
 * mode-entry list and fills in its presentation properties. AddExtensionAttributeObject adds the
 * new object under the hardware point and appends a struct entry linking it to a property of the
 * source point. It then branches on the attribute's data type (numeric, enum or boolean) to set
 * units, limits, state texts and defaults. For most properties a value given on the attribute
 * wins; otherwise, when AttributeLinkedAndTypeMatchesPoint holds, the value is copied from the
 * parent hardware point, and some properties get a fixed fallback.
 */
using SolreTra.Tools.Garvevex.Classes;
using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects;
using SolreTra.Tools.Garvevex.Objects.PropertyHandlers;
using SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces;
using SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Garvevex.Useful;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Useful;
using Enum = SolreTra.Tools.Garvevex.Objects.Enum;
using Boolean = System.Boolean;
using String = System.String;
using Bits = SolreTra.Tools.Garvevex.Objects.Bits;

namespace SolreTra.Tools.Garvevex.Applications.Controllers
{
    public partial class Diagram
    {
        public partial class BlockList : IEnumerable<Block>
        {
            /// <summary>
            /// Data types other than numeric, enum and boolean get only the mode entry and the
            /// name. The measurement system is used only by the numeric branch.
            /// </summary>
            private void AddExtensionAttributeObject(Object hwPointObject, ClassSet attributeHwPointClass, PointAttributeModel attribute, GenericPointModel point, String pointName, ChildDevice childDevice, MeasurementSystem measurementSystem)
            {
                // The new object is added under hwPointObject, and its ObjectIdentifier is what
                // the mode entry below refers to.
                Object attributeHwPointObject = hwPointObject.Add(attributeHwPointClass);
                // The count is read before Add, so it is the index of the appended item if Add
                // appends at the end. For example, a list of 3 entries gives index 3, the new
                // fourth entry.
                var indexOfNewItem = childDevice.Object.Properties[AttributeSet.ModeEntryList].AsArray().Items.Count;
                childDevice.Object.Properties[AttributeSet.ModeEntryList].AsArray().Items.Add();
                StructPropertyHandler structPropertyHandler = childDevice.Object.Properties[AttributeSet.ModeEntryList].AsArray().Items[indexOfNewItem].AsStruct();
                structPropertyHandler.Items[StructElementSet.ObjectIdentifier].First().AsBACoid().Value = attributeHwPointObject.ObjectIdentifier;
                StructPropertyHandler structPropertyHandlerAssociation = structPropertyHandler.Items[StructElementSet.ObjectPropertyReference].First().AsStruct();
                // The association points at the source point through its class and instance, and
                // at the attribute's property below.
                structPropertyHandlerAssociation.Items[StructElementSet.ExternalReferenceAssociationObject].First().AsBACoid().Value = new BACoid((Int32)point.Class, (Int32)point.Instance);
                structPropertyHandlerAssociation.Items[StructElementSet.PropertyIdentifier].First().AsEnum().Value = new Enum((UInt16)attribute.Property.Value);
                // The unchecked cast turns -1 into 65535, with all 16 bits set.
                structPropertyHandlerAssociation.Items[StructElementSet.ArrayIndex].First().AsUnsignedShort().Value = unchecked((UInt16)(-1));
                // The device part always uses the Device class with the default instance, not the
                // child device's own identifier.
                structPropertyHandlerAssociation.Items[StructElementSet.DeviceIdentifier].First().AsBACoid().Value = new BACoid(ClassSet.Device, BACoid.Default.Instance);
                structPropertyHandler.Items[StructElementSet.DataType].First().AsEnum().Value = new Enum((UInt16)attribute.TargetAttributeDataType);
                structPropertyHandler.Items[StructElementSet.RefreshRate].First().AsUnsignedShort().Value = point.UpdateRate;
                structPropertyHandler.Items[StructElementSet.ObjectType].First().AsEnum().Value = new Enum((UInt16)attribute.OwnershipType);
                // This builds 32 flags: 30 false bits, then ReinforceWrites, then whether the
                // write strategy is OutOfService. With ReinforceWrites true and strategy
                // OutOfService, only the last two bits are set.
                structPropertyHandler.Items[StructElementSet.ControlFlags].First().AsBits().Value = new Bits(Enumerable.Repeat(false, 30).Append(new[] { attribute.ReinforceWrites, attribute.WriteStrategy == AttributeWriteStrategy.OutOfService }));
                structPropertyHandler.Items[StructElementSet.ExternalReferenceAssociationObject].First().AsString().Value = attribute.Id;
                structPropertyHandler.Items[StructElementSet.GarvevexAttribute].First().AsString().Value = attribute.Name;
                // The name joins the point name and the attribute name with one space, for example
                // "AHU1" and "Setpoint" give "AHU1 Setpoint".
                attributeHwPointObject.Properties[AttributeSet.Name].AsString().Value = $"{pointName} {attribute.Name}";
                if (attribute.DataType == PortDataTypeSet.Numeric)
                {
                    // Numeric attributes need type properties for the current measurement system;
                    // if there are none, the whole call fails with an exception.
                    if (!attribute.TypeProperties.TryGetValue(measurementSystem, out var typeProperties))
                        throw new Exception("Unable to find values for the current measurement system.");
                    // Each property is set only when the object's class has it. A value counts as
                    // given only if it differs from its default, so a configured 0 falls through
                    // to the copy from the parent point.
                    if (attributeHwPointObject.Properties[AttributeSet.PresentationUnitsEnable] != null)
                        if (attribute.GetDisplayPrecision(measurementSystem) is var displayPrecision && displayPrecision != default) attributeHwPointObject.Properties[AttributeSet.PresentationUnitsEnable].AsEnum().Value = new Enum((UInt16)displayPrecision);
                        else if (AttributeLinkedAndTypeMatchesPoint(attribute, point)) attributeHwPointObject.Properties[AttributeSet.PresentationUnitsEnable].AsEnum().Value = hwPointObject.Properties[AttributeSet.PresentationUnitsEnable].AsEnum().Value;
                    if (attributeHwPointObject.Properties[AttributeSet.Units] != null)
                        if (attribute.GetUnits(measurementSystem) is var units && units != default) attributeHwPointObject.Properties[AttributeSet.Units].AsEnum().Value = new Enum((UInt16)units);
                        else if (AttributeLinkedAndTypeMatchesPoint(attribute, point)) attributeHwPointObject.Properties[AttributeSet.Units].AsEnum().Value = hwPointObject.Properties[AttributeSet.Units].AsEnum().Value;
                    // The change-of-value increment has a third fallback, derived from the display
                    // precision already set on the new object. So the precision block above must
                    // run first.
                    if (attributeHwPointObject.Properties[AttributeSet.CovInc] != null)
                        if (attribute.GetCovIncrement(measurementSystem) is var covIncrement && covIncrement != default) attributeHwPointObject.Properties[AttributeSet.CovInc].AsFloat().Value = (Single)covIncrement;
                        else if (AttributeLinkedAndTypeMatchesPoint(attribute, point)) attributeHwPointObject.Properties[AttributeSet.CovInc].AsFloat().Value = hwPointObject.Properties[AttributeSet.CovInc].AsFloat().Value;
                        else
                        {
                            DisplayPrecisionSet dpSet = (DisplayPrecisionSet)attributeHwPointObject.Properties[AttributeSet.PresentationUnitsEnable].AsEnum().Value.Member;
                            // If the precision has no entry in the lookup, TryGetValue leaves
                            // cofInc at 0, and 0 is written.
                            GenericPointModel.CovIncrementsFromDisplayPrecision.TryGetValue(dpSet, out float cofInc);
                            attributeHwPointObject.Properties[AttributeSet.CovInc].AsFloat().Value = cofInc;
                        }
                    // The maximum, minimum and relinquish default follow the same rule: the
                    // attribute's non-default value, else the parent's value when linked and
                    // matching, else left unchanged.
                    if (attributeHwPointObject.Properties[AttributeSet.MaxPresValue] != null)
                        if (attribute.GetMaxValue(measurementSystem) is var maxValue && maxValue != default) attributeHwPointObject.Properties[AttributeSet.MaxPresValue].AsFloat().Value = (Single)maxValue;
                        else if (AttributeLinkedAndTypeMatchesPoint(attribute, point)) attributeHwPointObject.Properties[AttributeSet.MaxPresValue].AsFloat().Value = hwPointObject.Properties[AttributeSet.MaxPresValue].AsFloat().Value;
                    if (attributeHwPointObject.Properties[AttributeSet.MinPresValue] != null)
                        if (attribute.GetMinValue(measurementSystem) is var minValue && minValue != default) attributeHwPointObject.Properties[AttributeSet.MinPresValue].AsFloat().Value = (Single)minValue;
                        else if (AttributeLinkedAndTypeMatchesPoint(attribute, point)) attributeHwPointObject.Properties[AttributeSet.MinPresValue].AsFloat().Value = hwPointObject.Properties[AttributeSet.MinPresValue].AsFloat().Value;
                    if (attributeHwPointObject.Properties[AttributeSet.RelinquishDefault] != null)
                        if (attribute.GetDefaultValue(measurementSystem) is var defaultValue && defaultValue != default) attributeHwPointObject.Properties[AttributeSet.RelinquishDefault].AsFloat().Value = (Single)defaultValue;
                        else if (AttributeLinkedAndTypeMatchesPoint(attribute, point)) attributeHwPointObject.Properties[AttributeSet.RelinquishDefault].AsFloat().Value = hwPointObject.Properties[AttributeSet.RelinquishDefault].AsFloat().Value;
                }
                else if (attribute.DataType == PortDataTypeSet.Enum)
                {
                    // Enum details are always read from the None measurement-system entry.
                    EnumProperties enumProperties = attribute.TypeProperties[MeasurementSystem.None] as EnumProperties;
                    // With the built-in dictionary, states come from a predefined set or the
                    // parent point. With any other dictionary, custom states are built from the
                    // attribute's element.
                    if (enumProperties.Dictionary == TypeProperties.GarvevexDictionary)
                        if (enumProperties.Set != null) Helpers.UpdateStatesText(attributeHwPointObject, (EnumSet)(UInt16)Int32.Parse(enumProperties.Set));
                        else if (AttributeLinkedAndTypeMatchesPoint(attribute, point))
                        {
                            // The states-text choice, the per-state text element and the number of
                            // states are copied together, so the copied texts and their count stay
                            // consistent.
                            attributeHwPointObject.Properties[AttributeSet.StatesText].AsEnum().Value = hwPointObject.Properties[AttributeSet.StatesText].AsEnum().Value;
                            attributeHwPointObject.Properties[AttributeSet.StateText].SetElement((Garvevex.Objects.Elements.IValue)hwPointObject.Properties[AttributeSet.StateText].GetElement(null));
                            attributeHwPointObject.Properties[AttributeSet.NumberOfStates].AsUnsignedShort().Value = hwPointObject.Properties[AttributeSet.NumberOfStates].AsUnsignedShort().Value;
                        }
                        else Helpers.UpdateStatesText(attributeHwPointObject, EnumSet.ActiveInactive);
                    else
                    {
                        // The custom values are gathered into a list before
                        // SetStateTextRelatedProperties writes them.
                        var states = enumProperties.GetCustomSetValues(attribute.Element).ToList();
                        SetStateTextRelatedProperties(attributeHwPointObject, states);
                    }
                    // The default is written only when it is stored as a UInt16. Any other stored
                    // type is treated like a missing default.
                    if (attributeHwPointObject.Properties[AttributeSet.RelinquishDefault] != null)
                        if (enumProperties.Default is UInt16 defaultValue) attributeHwPointObject.Properties[AttributeSet.RelinquishDefault].AsEnum().Value = new Enum(defaultValue);
                        else if (AttributeLinkedAndTypeMatchesPoint(attribute, point)) attributeHwPointObject.Properties[AttributeSet.RelinquishDefault].AsEnum().Value = hwPointObject.Properties[AttributeSet.RelinquishDefault].AsEnum().Value;
                }
                else if (attribute.DataType == PortDataTypeSet.Boolean)
                {
                    // The boolean branch mirrors the enum branch. It copies the inactive and
                    // active texts instead of a state list, and its fallback set is FalseTrue.
                    BooleanProperties booleanProperties = attribute.TypeProperties[MeasurementSystem.None] as BooleanProperties;
                    // As for enums, the built-in dictionary uses a predefined set or the parent
                    // point, and any other dictionary builds custom states from the attribute's
                    // element.
                    if (booleanProperties.Dictionary == TypeProperties.GarvevexDictionary)
                        if (booleanProperties.Set != null) Helpers.UpdateStatesText(attributeHwPointObject, (EnumSet)(UInt16)Int32.Parse(booleanProperties.Set));
                        else if (AttributeLinkedAndTypeMatchesPoint(attribute, point))
                        {
                            attributeHwPointObject.Properties[AttributeSet.InactiveTextValue].AsString().Value = hwPointObject.Properties[AttributeSet.InactiveTextValue].AsString().Value;
                            attributeHwPointObject.Properties[AttributeSet.ActiveTextValue].AsString().Value = hwPointObject.Properties[AttributeSet.ActiveTextValue].AsString().Value;
                            attributeHwPointObject.Properties[AttributeSet.StatesText].AsEnum().Value = hwPointObject.Properties[AttributeSet.StatesText].AsEnum().Value;
                        }
                        else Helpers.UpdateStatesText(attributeHwPointObject, EnumSet.FalseTrue);
                    else
                    {
                        // Custom boolean states are gathered from the attribute's element into a
                        // list and applied the same way as custom enum states.
                        var states = booleanProperties.GetCustomSetValues(attribute.Element).ToList();
                        SetStateTextRelatedProperties(attributeHwPointObject, states);
                    }
                    // A boolean default is stored as an enum value, 1 for true and 0 for false. A
                    // default of any other type falls through to the copy from the parent point.
                    if (attributeHwPointObject.Properties[AttributeSet.RelinquishDefault] != null)
                        if (booleanProperties.Default is Boolean defaultValue) attributeHwPointObject.Properties[AttributeSet.RelinquishDefault].AsEnum().Value = new Enum(defaultValue ? (UInt16)1 : (UInt16)0);
                        else if (AttributeLinkedAndTypeMatchesPoint(attribute, point)) attributeHwPointObject.Properties[AttributeSet.RelinquishDefault].AsEnum().Value = hwPointObject.Properties[AttributeSet.RelinquishDefault].AsEnum().Value;
                }
            }
            /// <summary>
            /// Every copy-from-parent fallback depends on this test. It holds only when the
            /// attribute's element is linked and the attribute has the same data type as the point,
            /// so values are never copied between points of different types.
            /// </summary>
            private Boolean AttributeLinkedAndTypeMatchesPoint(PointAttributeModel attribute, GenericPointModel point) => attribute.Element.Linked && attribute.DataType == point.DataType;
        }
    }
}
