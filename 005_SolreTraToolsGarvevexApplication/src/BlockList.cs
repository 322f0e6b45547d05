/*
 * Fills in a hardware point and a block port from a generic point definition, and adds sensor
 * blocks to a control sequence. The sensor code builds a sensor block tied to a signal and creates
 * a matching device object, whose present value the sensor references through property-list item
 * 0. The public AddSensor calls the private one without unmapping the application. It then follows
 * that reference back to the device object to set its port number and device type. The configure
 * method does its work by data type: float, enum and boolean each have their own branch.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

using SolreTra.Tools.Garvevex.Classes;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects;
using SolreTra.Tools.Garvevex.Objects.PropertyHandlers;
using SolreTra.Tools.Useful;
using SolreTra.Tools.Useful.Extensions.Exceptions;

using Enum = SolreTra.Tools.Garvevex.Objects.Enum;
using Object = SolreTra.Tools.Garvevex.Objects.Object;

namespace SolreTra.Tools.Garvevex.Applications.Controllers
{
	public partial class Diagram
	{
		public partial class BlockList: IEnumerable<Block>
		{
			/// <summary>
			/// Copies the generic point's settings for the given measurement system onto the
			/// hardware point object and onto the Value of the port that uses it. Each property is
			/// written only when the hardware point has it and the definition supplies a value;
			/// otherwise the existing value stays.
			/// </summary>
			private void ConfigureHardwarePointForGenericInterface(Object hwPointObject, Applications.Controllers.GenericInterfaces.GenericPointModel point, Applications.Controllers.GenericInterfaces.Elements.MeasurementSystem measurementSystem, Object port, Block block)
			{
				// apply to controller...
				if (!(block is SensorPrimitiveBlock) && !(block is ControlPointPrimitiveBlock))
				{
					throw new ArgumentException("Argument 'block' must be an isntance of SensorPrimitiveBlock or COntrolPointPrimitiveBlock.");
				}

				// The hardware-point view gives the typed display-precision and units members used
				// below, each guarded by its Has flag.
				var hwp = hwPointObject.AsHardwarePoint();

				// Data types other than Float, Enum and Boolean reach the default case and change
				// nothing.
				switch (point.DataType)
				{
					case PortDataTypeSet.Float:
						{
							// Float settings depend on the measurement system, so a definition
							// with no entry for it stops the whole configuration here.
							if (!point.TypeProperties.TryGetValue(measurementSystem, out var typePropertiesAbstractBase)) { throw new Exception("Unable to find values for the current measurement system."); }
							// The entry is read as FloatProperties; its Units feed the hardware
							// point's units below.
							var typeProperties = typePropertiesAbstractBase as Applications.Controllers.GenericInterfaces.FloatProperties;

							// set the hardware point display precision...
							var displayPrecision = point.GetDisplayPrecision(measurementSystem);
							if (hwp.HasDisplayPrecision && displayPrecision.HasValue) { hwp.DisplayPrecision = displayPrecision.Value; }

							var units = typeProperties.Units;
							// The model's numeric unit value is cast straight to UnitSet.
							if (hwp.HasUnits && units.HasValue) { hwp.Units = (UnitSet)units.Value; }

							// set the hardware point cov-increment, or set the CoV to the custom 'appropriate' setting based on display precision.
							var hwpCovIncrement = hwPointObject.Properties[AttributeSet.CovIncrement];
							var covIncrement = point.GetCovIncrement(measurementSystem);
							// An increment from the definition takes priority over the
							// precision-based fallback below.
							if (hwpCovIncrement != null && covIncrement.HasValue) { hwpCovIncrement.AsFloat().Value = covIncrement.Value; }
							else if (hwpCovIncrement != null)
							{
								// This fallback is used when the point has a CoV increment
								// attribute but the definition gives no increment. If the precision
								// is missing from the table, TryGetValue leaves the value at 0 and
								// 0 is written.
								GenericInterfaces.GenericPointModel.CovIncrementsFromDisplayPrecision.TryGetValue(hwp.DisplayPrecision.Value, out float value);
								// The lookup reads the display precision as it stands after the
								// precision step above, so that step must come first. For example,
								// if precision was just set to 2, the table entry for 2 is
								// written.
								hwpCovIncrement.AsFloat().Value = value;
							}
							
							// set hw-point high and low limits...
							var hwpHighLimit = hwPointObject.Properties[AttributeSet.HighLimit];
							var highLimit = point.GetMaxValue(measurementSystem);
							// The high and low limits come from the definition's max and min
							// values for the current measurement system.
							if (hwpHighLimit != null && highLimit.HasValue) { hwpHighLimit.AsFloat().Value = highLimit.Value; }

							// set the hw-point low-limit...
							var hwpLowLimit = hwPointObject.Properties[AttributeSet.LowLimit];
							var lowLimit = point.GetMinValue(measurementSystem);
							if (hwpLowLimit != null && lowLimit.HasValue) { hwpLowLimit.AsFloat().Value = lowLimit.Value; }

							// set the default value of the hardware point...
							var hwpDefaultValue =hwPointObject.Properties[AttributeSet.Default];
							var defaultValue = point.GetDefaultValue(measurementSystem);
							if (hwpDefaultValue != null && defaultValue.HasValue) { hwpDefaultValue.AsFloat().Value = defaultValue.Value; }

							// set the value of the port on the object which uses the hardware point...
							var portValue = port.Properties[AttributeSet.Value];
							// The port gets the same default as the hardware point, so the block
							// starts at the value the hardware point would report by default.
							if (portValue != null && defaultValue.HasValue) { portValue.AsFloat().Value = defaultValue.Value; }
							break;
						}
					case PortDataTypeSet.Enum:
						{
							// Enum settings do not vary by measurement system and are read from
							// the None entry.
							var typeProperties = point.TypeProperties[GenericInterfaces.Elements.MeasurementSystem.None] as GenericInterfaces.EnumProperties;

							if (block is SensorPrimitiveBlock)
							{
								var sensor = block as SensorPrimitiveBlock;
								if (typeProperties.Dictionary == GenericInterfaces.TypeProperties.GarvevexDictionary)
								{
									// For the Garvevex dictionary, Set holds a number that is
									// parsed, narrowed to ushort and used as the EnumSet; a null
									// Set gives the custom multistate set. For example, "12"
									// becomes (EnumSet)12.
									sensor.StatesText = typeProperties.Set != null ? (EnumSet)(ushort)Int32.Parse(typeProperties.Set) : EnumSet.MultistateCustom;
								}
								else
								{
									// The custom values are built once into a list so both targets
									// below receive the same state texts.
									var custom = typeProperties.GetCustomSetValues(point.Element).ToList();
									sensor.StatesText = EnumSet.MultistateCustom;
									
									// A sensor's state texts go on its output port O1; the
									// control-point branch uses input port I1 instead.
									SetStateTextRelatedProperties(sensor.O1.Object, custom);
									SetStateTextRelatedProperties(hwPointObject, custom);
								}
							}
							else if (block is ControlPointPrimitiveBlock)
							{
								var cpoint = block as ControlPointPrimitiveBlock;
								if (typeProperties.Dictionary == GenericInterfaces.TypeProperties.GarvevexDictionary)
								{
									cpoint.StatesText = typeProperties.Set != null ? (EnumSet)(ushort)Int32.Parse(typeProperties.Set) : EnumSet.MultistateCustom;
								}
								else
								{
									var custom =  typeProperties.GetCustomSetValues(point.Element).ToList();
									cpoint.StatesText = EnumSet.MultistateCustom;

									SetStateTextRelatedProperties(cpoint.I1.Object, custom);
									SetStateTextRelatedProperties(hwPointObject, custom);
								}
							}

							var hwpDefaultValue = hwPointObject.Properties[AttributeSet.Default];
							var defaultValue = typeProperties.Default;
							// The enum default is wrapped in an Enum for both the hardware point
							// default and the port value.
							if (hwpDefaultValue != null && defaultValue.HasValue) { hwpDefaultValue.AsEnum().Value = new Enum(defaultValue.Value); }

							// set the value of the port on the object which uses the hardware point...
							var portValue = port.Properties[AttributeSet.Value];
							if (portValue != null && defaultValue.HasValue) { portValue.AsEnum().Value = new Enum(defaultValue.Value); }
							break;
						}
					case PortDataTypeSet.Boolean:
						{
							var typeProperties = point.TypeProperties[GenericInterfaces.Elements.MeasurementSystem.None] as GenericInterfaces.BooleanProperties;

							if (block is SensorPrimitiveBlock)
							{
								var sensor = block as SensorPrimitiveBlock;
								if (typeProperties.Dictionary == GenericInterfaces.TypeProperties.GarvevexDictionary)
								{
									// Boolean points use the binary custom set, not the multistate
									// one, when the dictionary is not Garvevex.
									sensor.StatesText = (EnumSet)(ushort)Int32.Parse(typeProperties.Set ?? "649" /* Garvevex_OnOff */);
								}
								else
								{
									var custom = typeProperties.GetCustomSetValues(point.Element).ToList();
									sensor.StatesText = EnumSet.BinaryCustom;

									SetStateTextRelatedProperties(sensor.O1.Object, custom);
									SetStateTextRelatedProperties(hwPointObject, custom);
								}
							}
							else if (block is ControlPointPrimitiveBlock)
							{
								var cpoint = block as ControlPointPrimitiveBlock;
								if (typeProperties.Dictionary == GenericInterfaces.TypeProperties.GarvevexDictionary)
								{
									cpoint.StatesText = (EnumSet)(ushort)Int32.Parse(typeProperties.Set ?? "649" /* Garvevex_OnOff */);
								}
								else
								{
									var custom = typeProperties.GetCustomSetValues(point.Element).ToList();
									cpoint.StatesText = EnumSet.BinaryCustom;

									SetStateTextRelatedProperties(cpoint.I1.Object, custom);
									SetStateTextRelatedProperties(hwPointObject, custom);
								}
							}
							var hwpDefaultValue = hwPointObject.Properties[AttributeSet.Default];
							var defaultValue = typeProperties.Default;
							// A boolean default is stored as an enum: true becomes 1 and false
							// becomes 0.
							if (hwpDefaultValue != null && defaultValue.HasValue) { hwpDefaultValue.AsEnum().Value = new Enum(defaultValue.Value ? (ushort)1 : (ushort)0); }
							
							// set the value of the port on the object which uses the hardware point...
							var portValue = port.Properties[AttributeSet.Value];
							if (portValue != null && defaultValue.HasValue) { portValue.AsEnum().Value = new Enum(defaultValue.Value ? (ushort)1 : (ushort)0); }
							break;
						}
					// Any other data type falls through without changes.
					default: break;
				}
			}




			/// <summary>
			/// Requires the diagram to be a control sequence and the signal to have a sensor port
			/// class. It creates the sensor block, records the signal id in ConnectedObjects and
			/// adds an O1 port of the signal's sensor port class and a property-list port. It then
			/// adds a device object with a shared instance number and links the sensor to that
			/// object's PresentValue.
			/// </summary>
			private SensorPrimitiveBlock AddSensor(String name, Signal signal, Boolean unmapApplication)
			{
				ExceptionHandlingExtensions.ThrowOnFalse(Diagram.Object.ClassId == ClassSet.Sequence, () => new Exception("Sensors can only be added to a control sequence."));
				ExceptionHandlingExtensions.ThrowOnNull((object)signal.SensorPortClass, () => new Exception("The given signal does not have a specified sensor port class."));

				var sensor = Add(ClassSet.SensorPrimitive, FolderNameSet.SensorPrimitive, (Enum?)null).AsSensorPrimitive();
				sensor.Object.Properties[AttributeSet.ConnectedObjects].AsArray().Items.Add((ushort)signal.SignalId);
				sensor.AddPort(signal.SensorPortClass.Value, AttributeSet.O1);
				// The property-list port object receives the defaults for its attribute-associated
				// objects as soon as it is added.
				sensor.AddPort(ClassSet.PropertyListArray, AttributeSet.PropertyList).Object.SetDefaultsForAttributeAssociatedObjects();

				// The instance is chosen across both the sensor class and the signal's class, so
				// the sensor and the new device object can share one number.
				var nextSensorInstance = Diagram.Object.Objects.GetNextCommonInstance(ClassSet.SensorPrimitive, signal.ClassId);
				sensor.Instance = nextSensorInstance;

				var destinationDevice = Diagram.Caf.Device.Object.Add(signal.ClassId, nextSensorInstance);

				// The signal writes its own properties onto the new device object before the
				// sensor refers to it.
				signal.WriteProperties(destinationDevice);

				// The empty item added here is assumed to be index 0; the public overload reads
				// item 0 to find the hardware point.
				sensor.Object.Properties[AttributeSet.PropertyListItems].AsArray().Items.Add();
				(sensor.Object.Properties[AttributeSet.PropertyListItems].AsArray().Items[0].AsAttributeReference()).Value = new AttributeReference(destinationDevice.Reference, AttributeSet.PresentValue);
				(destinationDevice.Properties[AttributeSet.Description].AsString()).Value = name;
				(sensor.Object.Properties[AttributeSet.Description].AsString()).Value = name;
				// These steps run after the link and descriptions are in place; the states text is
				// set to OnOff only when the block allows it.
				sensor.UpdateSourceMaxValues();
				if (sensor.CanSetStatesText) { sensor.StatesText = EnumSet.OnOff; }
				
				// Only callers passing true mark the sequence's points as not fully mapped; the
				// port-model overload passes false because it maps the point itself.
				if (unmapApplication) { Diagram.AsControlSequence().PointsAreFullyMapped = false; }
				
				return sensor;
			}
			/// <summary>
			/// Validates the port model, device model and signal before anything is created. The
			/// port must be an IO input that lists the signal, and the signal must not be coupled.
			/// The sensor is then added and its hardware point is bound to the port number.
			/// </summary>
			public SensorPrimitiveBlock AddSensor(String name, Signal signal, IOPortModel portModel)
			{
				ExceptionHandlingExtensions.ThrowOnFalse(portModel.ParentModel.PortType == PortTypeSet.IO, () => new Exception("The given port model must be for an IO-type device."));
				ExceptionHandlingExtensions.ThrowOnFalse(portModel.Signals.Where(s => s == signal.SignalId).Any(), () => new Exception("The given signal is not supported by the given port model."));
				ExceptionHandlingExtensions.ThrowOnNull(Diagram.Caf.Device.Model, () => new Exception("Can not map a hardware point without a device model."));
				ExceptionHandlingExtensions.ThrowOnTrue(Diagram.Caf.Device.Model.PortType != PortTypeSet.IO, () => new Exception("The given port model data type must be IO."));
				ExceptionHandlingExtensions.ThrowOnTrue(portModel.Type != IOPortTypeSet.Input, () => new Exception("The given port model is not an input port."));
				ExceptionHandlingExtensions.ThrowOnTrue(signal.Coupling, () => new Exception("Sensors do not support coupled signals (signals which use more than one port)."));

				// create the sensor and link it to the signal.
				var sensor = AddSensor(name, signal, false);

				// retrieve the associated hardware point...
				var reference = (sensor.Object.Properties[AttributeSet.PropertyListItems].AsArray().Items[0].AsAttributeReference()).Value.Reference;
				// This is the device object created by the private AddSensor, found through the
				// reference stored in property-list item 0.
				var hardwarePointObject = Diagram.Object.Objects[reference];
				
				// set the hardware point port-number
				hardwarePointObject.Properties[AttributeSet.Port].AsUnsignedByte().Value = (byte)portModel.Number.Value;

				// The device type is taken from the port model after the port number is set.
				HardwarePoint.SetDeviceType(hardwarePointObject, portModel);

				return sensor;
			}
		}
	}
}
