/*
 * Adds control points to control-sequence diagrams and maps port data types to block and hardware
 * classes. AddControlPoint first runs a series of checks, each throwing on failure. It then
 * creates a control-point block and a matching point on the child device under one instance
 * number. It links the block's output reference to that point's present value and copies the port
 * numbers and name onto it. The static helpers switch on the port data type and throw for any type
 * they do not list.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Useful.Extensions.Exceptions;

namespace SolreTra.Tools.Garvevex.Applications.Controllers {
	public partial class Diagram {
		public partial class BlockList : IEnumerable<Block> {
			/// <summary>
			/// Every check runs before Add is called, so a rejected call leaves the block list and
			/// the child device unchanged.
			/// </summary>
			public ControlPointPrimitiveBlock AddControlPoint(string name, Signal signal, ChildDevice childDevice, IOPortModel portModelA, IOPortModel portModelB) {
				(this.Diagram.Object.ClassId == ClassSet.ControlSequence).ThrowOnFalse(() => { return new Exception("Control points can only be added to a control sequence."); });
				// ControlPointPortClass is nullable, and the port creation below reads its Value,
				// so a missing class is rejected here.
				signal.ControlPointPortClass.ThrowOnNull(() => { return new Exception("The given signal does not have a specified control point port class."); });
				// The signal's id must appear in the signal lists of both port models.
				portModelA.Signals.Where(s => s == signal.SignalId).Any().ThrowOnFalse(() => { return new Exception("The given signal is not supported by the given port model (A)."); });
				portModelB.Signals.Where(s => s == signal.SignalId).Any().ThrowOnFalse(() => { return new Exception("The given signal is not supported by the given port model (B)."); });
				(portModelA.Type != IOPortTypeSet.Output).ThrowOnTrue(() => { return new Exception("The given port model (A) is not an output port."); });
				(portModelB.Type != IOPortTypeSet.Output).ThrowOnTrue(() => { return new Exception("The given port model (B) is not an output port."); });
				signal.Coupling.ThrowOnFalse(() => { return new Exception("The given signal does not support coupling."); });
				// This null check has to come before the coupled-port check, which reads PortType
				// from the same model.
				childDevice.Model.ThrowOnNull(() => { return new Exception("The given model is null."); });
				(portModelA.Number == portModelB.Number).ThrowOnTrue(() => { return new Exception("Port A and port B cannot be the same port."); });
				(childDevice.Model.PortType == PortTypeSet.Coupled).ThrowOnFalse(() => { return new Exception("This device does not support coupled signals."); });

				//Create the control point.
				var controlPoint = Add(ClassSet.ControlPoint, FolderNameSet.ControlPoints).AsControlPointPrimitive();
				//Add the "supported signal" to the attribute.
				controlPoint.Object.Properties[AttributeSet.SupportedSignals].AsArray().Items.Add((ushort)signal.SignalId);
				// The output port uses the signal's own port class, while the operating schedule
				// is always a float input block.
				controlPoint.AddPort(signal.ControlPointPortClass.Value, AttributeSet.OutputValue, true);
				controlPoint.AddPort(ClassSet.InputFloatBlock, AttributeSet.OperatingSchedule, true).Object.SetDefaultsForAttributeAssociatedObjects();
				//Clear out the Schedule Labels attribute.
				controlPoint.Object.Properties[AttributeSet.ScheduleLabels].AsArray().Items.Clear();
				//Add in a basic schedule label.
				controlPoint.Object.Properties[AttributeSet.ScheduleLabels].AsArray().Items.Add();
				// After the clear and a single Add, the label list holds exactly one entry, which
				// is set to 0.0.
				controlPoint.Object.Properties[AttributeSet.ScheduleLabels].AsArray().Items.Last().AsFloat().Value = 0.0f;

				//Instance the control point.
				var nextInstance = Diagram.Object.Objects.GetNextCommonInstance(ClassSet.ControlPoint, signal.ClassId);
				// The same instance number is given to the child point below, so the block and the
				// hardware point share it.
				controlPoint.Instance = nextInstance;

				//Add the control point to the child device.
				var childPoint = childDevice.Object.Add(signal.ClassId, nextInstance);
				signal.WriteProperties(childPoint);

				//Map the child device in the control point.
				controlPoint.Object.Properties[AttributeSet.OutputReference].AsArray().Items.Add();
				// Items[0] is the entry just added only if the output reference array was empty
				// beforehand.
				controlPoint.Object.Properties[AttributeSet.OutputReference].AsArray().Items[0].AsAttributeReference().Value = new AttributeReference(childPoint.Reference, AttributeSet.PresentValue);
				controlPoint.Object.Properties[AttributeSet.IsOutput].AsBoolean().Value = true;

				// Number is nullable, and Value throws if it is unset; the byte cast keeps only
				// the low eight bits, so 300 would be stored as 44.
				childPoint.Properties[AttributeSet.HplPortA].AsUnsignedByte().Value = (byte)portModelA.Number.Value;
				childPoint.Properties[AttributeSet.HplPortB].AsUnsignedByte().Value = (byte)portModelB.Number.Value;
				childPoint.Properties[AttributeSet.Name].AsString().Value = name;

				//Set the name of the control point.
				controlPoint.Object.Properties[AttributeSet.Name].AsString().Value = name;
				//Set the relationship defaults between the hardware point and the controller.
				HardwarePoint.SetDeviceType(childPoint, portModelA, portModelB);
				// Blocks that cannot take states text keep whatever they already have.
				if(controlPoint.CanSetStatesText) {
					controlPoint.StatesText = EnumSet.BiStateOnOffText;
				}

				return controlPoint;
			}

			/// <summary>
			/// Negated and not-negated ports both map to the single binary sensor class, so
			/// negation does not affect the sensor type.
			/// </summary>
			internal static ClassSet GetSensorBlockType(PortDataTypeSet dataType) {
				switch(dataType) {
					case PortDataTypeSet.NotNegated:
					case PortDataTypeSet.Negated:
						return ClassSet.BinarySensor;
					case PortDataTypeSet.Float:
						return ClassSet.AnalogSensor;
				}
				throw new Exception("Unexpected port data type.");
			}

			/// <summary>
			/// Unlike the sensor mapping, a negated port here selects its own command class.
			/// </summary>
			internal static ClassSet GetGenericInterfaceBlockType(PortDataTypeSet dataType) {
				switch(dataType) {
					case PortDataTypeSet.NotNegated:
						return ClassSet.BianryOutputCommand;
					case PortDataTypeSet.Negated:
						return ClassSet.BinaryOutputCommandNeg;
					case PortDataTypeSet.Float:
						return ClassSet.AnalogOutputCommand;
				}
				throw new Exception("Unexpected port data type.");
			}

			/// <summary>
			/// As with sensor blocks, negation is ignored, and only binary versus float decides the
			/// hardware class.
			/// </summary>
			internal static ClassSet GetSensorHardwareType(PortDataTypeSet dataType) {
				switch(dataType) {
					case PortDataTypeSet.NotNegated:
					case PortDataTypeSet.Negated:
						return ClassSet.BinaryHardwarePoint;
					case PortDataTypeSet.Float:
						return ClassSet.AnalogHardwarePoint;
				}
				throw new Exception("Unexpected port data type.");
			}

			internal static ClassSet GetGenericInterfaceHardwareType(PortDataTypeSet dataType) {
				switch(dataType) {
					case PortDataTypeSet.NotNegated:
						return ClassSet.BianryOutputCommand;
					case PortDataTypeSet.Negated:
						return ClassSet.BinaryOutputCommandNeg;
					case PortDataTypeSet.Float:
						return ClassSet.AnalogOutputCommand;
				}
				throw new Exception("Unexpected port data type.");
			}
		}
	}
}
