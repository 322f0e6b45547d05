using SolreTra.Tools.Garvevex.Classes;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects;
using SolreTra.Tools.Useful.Extensions.Exceptions;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SolreTra.Tools.Garvevex.Applications.Controllers {
    /// <summary>
    /// Represents a diagram of a control sequence.
    /// </summary>
    public partial class Diagram {
        /// <summary>
        /// Represents a list of blocks within a diagram.
        /// </summary>
        public partial class BlockList : IEnumerable<Block> {
            /// <summary>
            /// Adds a sensor block to this block list.
            /// </summary>
            /// <param name="name"></param>
            /// <param name="signal"></param>
            /// <param name="childDevice"></param>
            /// <param name="portModel"></param>
            /// <returns></returns>
            public SensorPrimitiveBlock AddSensor(string name, Signal signal, ChildDevice childDevice, IOPortModel portModel) {
                // validate input:
                (this.Diagram.Object.ClassId == ClassSet.ControlSequence).ThrowOnFalse(() => new Exception("Sensors can only be added to a control sequence."));
                // SensorPortClass.Value is read below without another check, so a signal with no
                // sensor port class must be rejected here.
                signal.SensorPortClass.ThrowOnNull(() => new Exception("The given signal does not have a specified sensor port class."));
                // The port model must list this signal's id, otherwise it cannot carry the signal.
                portModel.Signals.Where(s => s == signal.SignalId).Any().ThrowOnFalse(() => new Exception("The given signal is not supported by the given port model."));
                (portModel.Type != IOPortTypeSet.Input).ThrowOnTrue(() => new Exception("The given port model is not an input port."));
                signal.Coupling.ThrowOnTrue(() => new Exception("Sensors do not support coupled signals (signals which use more than one port)."));
                // Both branches below read Model.PortType, so a missing model has to stop here.
                childDevice.Model.ThrowOnNull(() => new Exception("Can not map a hardware point without a device model."));

                // handle both possible device models:
                if(childDevice.Model.PortType == PortTypeSet.Analog) {
                    // The analog and counter branches are the same except for how the point is
                    // tied to the port, so keep them in step.
                    SensorPrimitiveBlock sensor = this.Add(ClassSet.SensorPrimitive, FolderNameSet.ApplicationBlocks).AsSensorPrimitive();
                    sensor.Object.Properties[AttributeSet.Source_Of_Data].AsArray().Items.Add((ushort)signal.SignalId);
                    sensor.AddPort(signal.SensorPortClass.Value, AttributeSet.Sensor_Source_Port);
                    // The report port is always an analog output, whatever the signal type.
                    sensor.AddPort(ClassSet.AnalogOutput, AttributeSet.Report_Destination_Port).Object.SetDefaultsForAttributeAssociatedObjects();

                    // create the hardware point:
                    int nextInstance = this.Diagram.Object.Objects.GetNextCommonInstance(ClassSet.SensorPrimitive, signal.ClassId);
                    // The block and the hardware point share one instance number, taken from a
                    // lookup across both the sensor class and the signal's class. This keeps the
                    // number free in both.
                    sensor.Instance = nextInstance;
                    Object point = childDevice.Object.Add(signal.ClassId, nextInstance);
                    // The signal's properties are written first so that the Sub_Type and
                    // Description set below override anything it writes.
                    signal.WriteProperties(point);

                    // This assumes the new block starts with an empty Sources array, so the item
                    // just added is index 0.
                    sensor.Object.Properties[AttributeSet.Sources].AsArray().Items.Add();
                    sensor.Object.Properties[AttributeSet.Sources].AsArray().Items[0].AsAttributeReference().Value = new AttributeReference(point.Reference, AttributeSet.Present_Value);
                    // The port number is narrowed to a byte with an unchecked cast, so a number
                    // above 255 wraps. For example, 256 becomes 0. A port model with no number
                    // throws here.
                    point.Properties[AttributeSet.Sub_Type].AsUnsignedByte().Value = (byte)portModel.Number.Value;
                    point.Properties[AttributeSet.Description].AsString().Value = name;
                    sensor.Object.Properties[AttributeSet.Description].AsString().Value = name;
                    HardwarePoint.SetDeviceType(point, portModel);

                    // update max values & states text (for RC-295):
                    sensor.UpdateSourceMaxValues();
                    // Null states text is only applied when the block allows states text.
                    if(sensor.CanSetStatesText) {
                        sensor.StatesText = EnumSet.NullStatesText;
                    }

                    return sensor;
                }
                else if(childDevice.Model.PortType == PortTypeSet.IntegerCounter) {
                    SensorPrimitiveBlock sensor = this.Add(ClassSet.SensorPrimitive, FolderNameSet.ApplicationBlocks).AsSensorPrimitive();
                    sensor.Object.Properties[AttributeSet.Source_Of_Data].AsArray().Items.Add((ushort)signal.SignalId);
                    sensor.AddPort(signal.SensorPortClass.Value, AttributeSet.Sensor_Source_Port);
                    sensor.AddPort(ClassSet.AnalogOutput, AttributeSet.Report_Destination_Port).Object.SetDefaultsForAttributeAssociatedObjects();

                    // create the hardware point:
                    int nextInstance = this.Diagram.Object.Objects.GetNextCommonInstance(ClassSet.SensorPrimitive, signal.ClassId);
                    sensor.Instance = nextInstance;
                    Object point = childDevice.Object.Add(signal.ClassId, nextInstance);
                    signal.WriteProperties(point);

                    sensor.Object.Properties[AttributeSet.Sources].AsArray().Items.Add();
                    sensor.Object.Properties[AttributeSet.Sources].AsArray().Items[0].AsAttributeReference().Value = new AttributeReference(point.Reference, AttributeSet.Present_Value);
                    // Counter points are linked through the device attribute named by the port
                    // model instead of Sub_Type. A plain object reference is tried before a
                    // nullable one.
                    if(childDevice.Object.Properties[portModel.Property.Value].AsObjectReference() != null) {
                        childDevice.Object.Properties[portModel.Property.Value].AsObjectReference().Value = new ObjectReference(point.Reference);
                    }
                    else if(childDevice.Object.Properties[portModel.Property.Value].AsNullableObjectReference() != null) {
                        childDevice.Object.Properties[portModel.Property.Value].AsNullableObjectReference().Value = new ObjectReference(point.Reference);
                    }
                    else {
                        // When this throws, the block and the hardware point have already been
                        // added.
                        throw new Exception("Unable to add a sensor at the given port model's specified attribute, because the attribute is not an object reference on the device.");
                    }
                    point.Properties[AttributeSet.Description].AsString().Value = name;
                    sensor.Object.Properties[AttributeSet.Description].AsString().Value = name;
                    HardwarePoint.SetDeviceType(point, portModel);

                    // update max values & states text (for RC-295):
                    sensor.UpdateSourceMaxValues();
                    if(sensor.CanSetStatesText) {
                        sensor.StatesText = EnumSet.NullStatesText;
                    }

                    return sensor;
                }
                else {
                    // Any other port type is rejected before a block or point is created.
                    throw new Exception("Unsupported port model data type.");
                }
            }
            /// <summary>
            /// Adds a miscellaneous sensor block to this block list.
            /// </summary>
            /// <param name="name"></param>
            /// <param name="hardwarePoint"></param>
            /// <param name="attribute"></param>
            /// <returns></returns>
            public SensorPrimitiveBlock AddMiscellaneousSensor(string name, HardwarePoint hardwarePoint, AttributeSet attribute) {
                // The class data returns null when the point's class has no such attribute.
                Classes.Elements.Property property = this.Diagram.Caf.ClassData.GetProperty(hardwarePoint.Object.ClassId, attribute);
                property.ThrowOnNull(() => new Exception("The given attribute does not exist on the given hardware point."));
                ClassSet portClassId;

                // use the class data to determine what port we should use:
                switch(property.Type) {
                    case "float":
                    case "double":
                    case "unsignedShort":
                    case "short":
                    case "unsignedByte":
                    case "unsignedLong":
                    case "long":
                        // Every numeric type maps to an analog port. Sensors get output ports here
                        // and control points get input ports.
                        portClassId = ClassSet.AnalogOutput;
                        break;
                    case "boolean":
                        portClassId = ClassSet.BinaryOutput;
                        break;
                    case "enum":
                        portClassId = ClassSet.MultistateOutput;
                        break;
                    default:
                        // Unlisted types, such as strings, are rejected before any block is added.
                        throw new Exception("Unable to determine what type of port to create for O1.");
                }

                // begin setting up the sensor block:
                var sensor = this.Add(ClassSet.SensorPrimitive, FolderNameSet.ApplicationBlocks).AsSensorPrimitive();
                // This is the same Source_Of_Data value that AddMiscellaneousControlPoint uses.
                sensor.Object.Properties[AttributeSet.Source_Of_Data].AsArray().Items.Add((ushort)61);
                sensor.AddPort(portClassId, AttributeSet.Sensor_Source_Port);
                sensor.AddPort(ClassSet.AnalogOutput, AttributeSet.Report_Destination_Port).Object.SetDefaultsForAttributeAssociatedObjects();
                sensor.Object.Properties[AttributeSet.Sources].AsArray().Items.Add();
                // Unlike AddSensor, this reads the given attribute of an existing point instead of
                // Present_Value, and no new point is created.
                sensor.Object.Properties[AttributeSet.Sources].AsArray().Items[0].AsAttributeReference().Value = new AttributeReference(hardwarePoint.Object.Reference, attribute);
                sensor.Object.Properties[AttributeSet.Description].AsString().Value = name;

                // if we're dealing with an enumeration, configure states text:
                if(property.Type == "enum") {
                    // update states text (for RC-120):
                    UpdateStatesTextOnPortForMiscSensorOrControlPoint(sensor.O1, sensor.Object, hardwarePoint, attribute);
                }

                // update this sensor's properties on the destination point:
                sensor.UpdateSourceMaxValues();

                return sensor;
            }
            /// <summary>
            /// The port takes states text from another control point or sensor on the same point
            /// when one exists. The Equals checks keep the block from matching itself.
            /// </summary>
            private void UpdateStatesTextOnPortForMiscSensorOrControlPoint(Port port, Object cpOrSensorObject, HardwarePoint hardwarePoint, AttributeSet attributeId) {
                // check if the property is redirected to states text:
                if(Helpers.PropertyRedirectsToStatesText(hardwarePoint.Object, attributeId)) {
                    // we always want to use the states text of an existing sensor/cp if it exists,
                    // otherwise we want to use the hardware point's states text... this is because
                    // an hp governs the names of the states, and we don't want to create duplicate
                    // states text sets:
                    var cpToCopyStatesTextFrom = hardwarePoint.MappedControlPoints.FirstOrDefault(cp => !cpOrSensorObject.Equals(cp.Object) && Helpers.PropertyRedirectsToStatesText(hardwarePoint.Object, cp.DestinationAttribute));
                    // Both lookups always run, but a matching control point wins over a matching
                    // sensor.
                    var sensorToCopyStatesTextFrom = hardwarePoint.MappedSensors.FirstOrDefault(s => !cpOrSensorObject.Equals(s.Object) && Helpers.PropertyRedirectsToStatesText(hardwarePoint.Object, s.SourceAttribute));

                    // if we have an existing block to use, do so:
                    if(cpToCopyStatesTextFrom != null) {
                        // StatesText.Value throws if the matched block has no states text.
                        Helpers.UpdateStatesText(port.Object, cpToCopyStatesTextFrom.StatesText.Value);
                    }
                    else if(sensorToCopyStatesTextFrom != null) {
                        Helpers.UpdateStatesText(port.Object, sensorToCopyStatesTextFrom.StatesText.Value);
                    }
                    else {
                        // if we don't have a block to use, but the hp states text is an enum, attempt to find a match
                        // by converting the hp states text into the language of the controller - this is commonly
                        // used for Disabled/Enabled properties:
                        if(hardwarePoint.Object.Properties[AttributeSet.States_Text].AsEnum().EnumSet == EnumSet.DisabledEnabled) {
                            var enumSet = hardwarePoint.StatesText.Value;
                            var responseLocale = this.Diagram.AsControlSequence().Locale;
                            var translations = this.Diagram.Caf.GetTranslation(responseLocale);
                            // The point's states text is turned into its string form in the
                            // controller's locale so it can be matched by exact, case-sensitive
                            // text.
                            string threeStateSetString = enumSet.AsString();
                            // The cast to a nullable pair makes FirstOrDefault return null on no
                            // match, instead of a default pair with key 0 that could pass for a
                            // real set.
                            var setMatch = translations.GetSet((int)EnumSet.TwoToThreeStateMapping).Cast<KeyValuePair<int, string>?>().FirstOrDefault(kvp => kvp.Value.Value.Equals(threeStateSetString));
                            EnumSet setToUse;

                            // if there is a match found, use it:
                            if(setMatch.HasValue) {
                                var match = setMatch.Value;
                                // The key is narrowed to ushort before the enum cast, so keys
                                // above 65535 wrap.
                                setToUse = (EnumSet)(ushort)match.Key;
                            }
                            else {
                                // otherwise, fall back to null states text:
                                setToUse = EnumSet.NullStatesText;
                            }

                            // apply our decided states text to the output:
                            Helpers.UpdateStatesText(port.Object, setToUse);
                        }
                        else {
                            // otherwise, just use the hardware point's states text:
                            Helpers.UpdateStatesText(port.Object, hardwarePoint.StatesText.Value);
                        }
                    }
                }
                else {
                    // otherwise, if it's an enumeration property instead, we should use the states text from a property that has an enum set:
                    if(Helpers.TryGetEnumSetForProperty(hardwarePoint.Object, attributeId, out EnumSet? enumSet)) {
                        // If no enum set is found, the port's states text is left as it is.
                        Helpers.UpdateStatesText(port.Object, enumSet.Value);
                    }
                }
            }
            /// <summary>
            /// Adds a miscellaneous control point block to this block list.
            /// </summary>
            /// <param name="name"></param>
            /// <param name="hardwarePoint"></param>
            /// <param name="attribute"></param>
            /// <returns></returns>
            public ControlPointPrimitiveBlock AddMiscellaneousControlPoint(string name, HardwarePoint hardwarePoint, AttributeSet attribute) {
                // Writeable is a nullable bool, so the check below treats null as not writeable.
                var property = this.Diagram.Caf.ClassData.GetProperty(hardwarePoint.Object.ClassId, attribute);
                property.ThrowOnNull(() => new Exception("The given attribute does not exist on the given hardware point."));
                (property.Writeable == true).ThrowOnFalse(() => new Exception("Miscellaneous control points can only be used on writeable attributes."));
                ClassSet portClassId;

                // use the class data to determine what port we should use:
                switch(property.Type) {
                    case "float":
                    case "double":
                    case "unsignedShort":
                    case "short":
                    case "unsignedByte":
                    case "unsignedLong":
                    case "long":
                        // Control points drive the attribute, so their destination port is an
                        // input port.
                        portClassId = ClassSet.AnalogInput;
                        break;
                    case "boolean":
                        portClassId = ClassSet.BinaryInput;
                        break;
                    case "enum":
                        portClassId = ClassSet.MultistateInput;
                        break;
                    default:
                        throw new Exception("Unable to determine what type of port to create for I1.");
                }

                // begin setting up the control point block:
                var cp = this.Add(ClassSet.ControlPointPrimitive, FolderNameSet.Outputs).AsControlPointPrimitive();
                cp.Object.Properties[AttributeSet.Source_Of_Data].AsArray().Items.Add((ushort)61);
                cp.AddPort(portClassId, AttributeSet.Control_Destination_Port);
                cp.AddPort(ClassSet.AnalogInput, AttributeSet.Report_Destination_Port).Object.SetDefaultsForAttributeAssociatedObjects();
                // Control_Sources is cleared first so the single float source of 0 is the only
                // entry.
                cp.Object.Properties[AttributeSet.Control_Sources].AsArray().Items.Clear();
                cp.Object.Properties[AttributeSet.Control_Sources].AsArray().Items.Add();
                // Last() is the entry just added, since the array was cleared.
                cp.Object.Properties[AttributeSet.Control_Sources].AsArray().Items.Last().AsFloat().Value = 0;
                // This assumes Out_Of_Service_Source starts empty, so the added item is index 0
                // and refers to the point's attribute.
                cp.Object.Properties[AttributeSet.Out_Of_Service_Source].AsArray().Items.Add();
                cp.Object.Properties[AttributeSet.Out_Of_Service_Source].AsArray().Items[0].AsAttributeReference().Value = new AttributeReference(hardwarePoint.Object.Reference, attribute);
                cp.Object.Properties[AttributeSet.Ignore_Deadman].AsBoolean().Value = true;
                cp.Object.Properties[AttributeSet.Description].AsString().Value = name;

                // if we're dealing with an enumeration, configure states text:
                if(property.Type == "enum") {
                    // update states text (for RC-120):
                    UpdateStatesTextOnPortForMiscSensorOrControlPoint(cp.I1, cp.Object, hardwarePoint, attribute);
                }

                // Unlike the sensor methods, no source max values are updated here.
                return cp;
            }
            /// <summary>
            /// Adds a control point block to this block list.
            /// </summary>
            /// <param name="name"></param>
            /// <param name="signal"></param>
            /// <returns></returns>
            public ControlPointPrimitiveBlock AddControlPoint(string name, Signal signal) {
                return this.AddControlPoint(name, signal, true);
            }
        }
    }
}
