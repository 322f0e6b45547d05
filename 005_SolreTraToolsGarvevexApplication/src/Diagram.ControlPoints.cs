/*
 * Creates control point blocks inside a control sequence diagram, each paired with a hardware
 * point object that the block writes to. All three AddControlPoint overloads follow the same core
 * path: add a control point primitive to the floating blocks folder, give it an output port and a
 * demand limit priority port, reset its Values, and take one instance number for both classes. The
 * hardware point is created with that instance, and the block's first Requests entry points at the
 * hardware point's present value. The generic interface overload also records a control connection
 * on the child device. The port model overload reuses the private signal overload, then writes the
 * slot number and device type onto the hardware point it created.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces;
using SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects;
using SolreTra.Tools.Garvevex.Objects.PropertyHandlers;
using SolreTra.Tools.Useful;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Useful.Extensions.Exceptions;
using Enum = SolreTra.Tools.Garvevex.Objects.Enum;

namespace SolreTra.Tools.Garvevex.Applications.Controllers
{
    public partial class Diagram
    {
        public partial class BlockList : IEnumerable<Block>
        {
            /// <summary>
            /// Builds a control point that drives a generic interface output point on a child
            /// device. The control sequence check runs before the null checks. It throws if
            /// childDevice is not a generic interface device or has no generic interface model. A
            /// null name falls back to point.DefaultPointName, and the same name is given to both
            /// the block and the hardware point.
            /// </summary>
            public ControlPointPrimitiveBlock AddControlPoint(string name, ChildDevice childDevice, GenericOutputPointModel point)
            {
                (this.Diagram.Object.ClassId == ClassSet.ControlSequence).ThrowOnFalse(() => new Exception("Control points can only be added to a control sequence."));
                childDevice.ThrowOnNullArgument(nameof(childDevice));
                point.ThrowOnNullArgument(nameof(point));
                childDevice.IsGenericInterface.ThrowOnFalse(() => new Exception("Generic interface points can only be added to generic interface devices."));
                var interfacePointName = name ?? point.DefaultPointName;
                childDevice.GenericInterface.ThrowOnNull(() => new Exception("Could not find a matching generic interface model for the given child device."));

                // Boolean and UnsignedByte both map to a BooleanPort here, while the hardware
                // mapping below keeps them apart (BinaryOutput versus MultistateOutput). Any other
                // data type throws.
                ClassSet GetControlPointPortClass(PortDataTypeSet dataType)
                {
                    switch (dataType)
                    {
                        case PortDataTypeSet.Float:
                            return ClassSet.FloatPort;

                        case PortDataTypeSet.Boolean:
                        case PortDataTypeSet.UnsignedByte:
                            return ClassSet.BooleanPort;

                        default:
                            throw new Exception("Unexpected port data type.");
                    }
                }

                // Used both for the main hardware point and, inside the loop at the end, for each
                // attribute model's data type, so an unsupported type in either place throws.
                ClassSet GetHardwarePointClass(PortDataTypeSet dataType)
                {
                    switch (dataType)
                    {
                        case PortDataTypeSet.Float:
                            return ClassSet.AnalogOutput;

                        case PortDataTypeSet.UnsignedByte:
                            return ClassSet.MultistateOutput;

                        case PortDataTypeSet.Boolean:
                            return ClassSet.BinaryOutput;

                        default:
                            throw new Exception("Unexpected port data type.");
                    }
                }

                // Add our control point primitive to the floaring blocksc.
                var controlPointPrimitive = this.Add(ClassSet.ControlPoint, FolderNameSet.FloatingBlocks).AsControlPointPrimitive();
                // The generic interface path always adds the fixed value 63 here, where the signal
                // overload adds the signal's own id.
                controlPointPrimitive.Object.Properties[AttributeSet.ObjectTypesSupportedArray].AsArray()
                    .Items.Add((ushort)63);
                var controlPointOutput = controlPointPrimitive.AddPort(GetControlPointPortClass(point.DataType), AttributeSet.ControlPointOutput, true);
                var demandLimitPriority = controlPointPrimitive.AddPort(ClassSet.FloatPort, AttributeSet.DemandLimitPriority, true);
                demandLimitPriority.Object.SetDefaultsForAttributeAssociatedObjects();
                // Only the OutOfService write strategy changes the demand limit priority, and the
                // value is written after the port's defaults have been applied to the same object.
                if (point.WriteStrategy == AttributeWriteStrategy.OutOfService)
                {
                    demandLimitPriority.Object.Properties[AttributeSet.Float].AsFloat().Value = 8;
                }

                // Clearing and then adding one item leaves Values with exactly one entry set to 0,
                // whatever it held before.
                controlPointPrimitive.Object.Properties[AttributeSet.Values].AsArray().Items.Clear();
                controlPointPrimitive.Object.Properties[AttributeSet.Values].AsArray().Items.Add();
                controlPointPrimitive.Object.Properties[AttributeSet.Values].AsArray().Items.Last().AsFloat().Value = 0;

                // Passing both classes gives one instance number that the primitive and the
                // hardware point share, so the pair is linked by instance.
                var instance = this.Diagram.Object.Objects.GetNextCommonInstance(ClassSet.ControlPoint, GetHardwarePointClass(point.DataType));
                controlPointPrimitive.Instance = instance;
                var hardwarePoint = childDevice.Object.Add(GetHardwarePointClass(point.DataType), instance);
                // Index 0 is then written, and it is the item just added only if Requests started
                // out empty.
                controlPointPrimitive.Object.Properties[AttributeSet.Requests].AsArray().Items.Add();
                controlPointPrimitive.Object.Properties[AttributeSet.Requests].AsArray().Items[0].AsAttributeReference().Value =
                    new AttributeReference(hardwarePoint.Reference, AttributeSet.PresentValue);

                // Takes the unit system from the first control sequence in the hardware point's
                // Caf; First throws if there is none. The units feed both the configuration helper
                // and every extension object.
                var softwareUnits = (MeasurementSystem)hardwarePoint.Objects.Caf.ControlSequences.First().SystemOfUnits;


                // Add the device to the control connections array.
                var deviceIndex = childDevice.Object.Properties[AttributeSet.ControlConnections].AsArray().Items.Count;
                childDevice.Object.Properties[AttributeSet.ControlConnections].AsArray().Items.Add();
                var cc = childDevice.Object.Properties[AttributeSet.ControlConnections].AsArray().Items[deviceIndex].AsStruct();

                // The connection targets the new hardware point, while its source is the interface
                // point's own class and instance.
                cc.Items[StructElementSet.Target].First().AsBACoid().Value = hardwarePoint.ObjectIdentifier;

                var ds = cc.Items[StructElementSet.Source].First().AsStruct();
                ds.Items[StructElementSet.Object].First().AsBACoid().Value = new BACoid((int)point.Class, (int)point.Instance);
                ds.Items[StructElementSet.Type].First().AsEnum().Value =
                    new Enum((ushort)point.Property.Value);
                ds.Items[StructElementSet.ReliabilityEvaluationInhibit].First().AsUnsignedShort().Value = 65535;
                ds.Items[StructElementSet.Update].First().AsBACoid().Value = new BACoid(ClassSet.Device, BACoid.Default.Instance);
                cc.Items[StructElementSet.Destination].First().AsEnum().Value =
                    new Enum((ushort)point.TargetAttributeDataType);
                cc.Items[StructElementSet.SamplingRateLimit].First().AsUnsignedShort().Value = point.UpdateRate;
                cc.Items[StructElementSet.ConnectionQuality].First().AsEnum().Value =
                    new Enum((ushort)point.OwnershipType);

                // Builds 32 bits: 30 false, then ReinforceWrites at index 30 and the OutOfService
                // flag at index 31.
                cc.Items[StructElementSet.Flags].First().AsBits().Value = new Bits(Enumerable.Repeat(false, 30).Append(new[] { point.ReinforceWrites, point.WriteStrategy == AttributeWriteStrategy.OutOfService }));

                cc.Items[StructElementSet.Object].First().AsString().Value = point.Id;
                cc.Items[StructElementSet.Units].First().AsString().Value = "";

                hardwarePoint.Properties[AttributeSet.Name].AsString().Value = interfacePointName;
                controlPointPrimitive.Object.Properties[AttributeSet.Name].AsString().Value = interfacePointName;

                // Runs after the name and the control connection are in place, and gets both the
                // output port object and the primitive block.
                ConfigureHardwarePointForGenericInterface(hardwarePoint, point, softwareUnits, controlPointOutput.Object,
                    controlPointPrimitive);

                // Add extensions provided as part of PointAttributeModel.
                foreach (var pointAttributeModel in point.Attributes)
                {
                    // Each attribute model adds one extension object on the hardware point, whose
                    // class comes from the attribute's own data type, not from the main point's.
                    AddExtensionAttributeObject(hardwarePoint, GetHardwarePointClass(pointAttributeModel.DataType),
                        pointAttributeModel, point, interfacePointName, childDevice, softwareUnits);
                }

                return controlPointPrimitive;
            }

            /// <summary>
            /// Signal-based path. The signal supplies the supported type id, the output port class,
            /// the hardware class and its own properties. The hardware point goes on the diagram's
            /// Caf device, not on a child device. It throws when the diagram is not a control
            /// sequence or the signal has no control point port class.
            /// </summary>
            private ControlPointPrimitiveBlock AddControlPoint(string name, Signal signal, bool unmapApplication)
            {
                (this.Diagram.Object.ClassId == ClassSet.ControlSequence).ThrowOnFalse(() => new Exception("Control points can only be added to a control sequence."));
                signal.ControlPointPortClass.ThrowOnNull(() => new Exception("The given signal does not have a specified control point port class."));

                // Add our control point primitive to the floaring blocksc.
                var cs = this.Add(ClassSet.ControlPoint, FolderNameSet.FloatingBlocks)
                    .AsControlPointPrimitive();
                cs.Object.Properties[AttributeSet.ObjectTypesSupportedArray].AsArray().Items.Add((ushort)signal.SignalId);
                cs.AddPort(signal.ControlPointPortClass.Value, AttributeSet.ControlPointOutput, true);
                var dlp = cs.AddPort(ClassSet.FloatPort, AttributeSet.DemandLimitPriority, true);
                dlp.Object.SetDefaultsForAttributeAssociatedObjects();

                cs.Object.Properties[AttributeSet.Values].AsArray().Items.Clear();
                cs.Object.Properties[AttributeSet.Values].AsArray().Items.Add();
                cs.Object.Properties[AttributeSet.Values].AsArray().Items.Last().AsFloat().Value = 0;

                var instance = this.Diagram.Object.Objects.GetNextCommonInstance(ClassSet.ControlPoint, signal.ClassId);
                cs.Instance = instance;

                var hp = this.Diagram.Caf.Device.Object.Add(signal.ClassId, instance);
                // Runs before Requests, the name and the states text are written on the new
                // objects.
                signal.WriteProperties(hp);

                cs.Object.Properties[AttributeSet.Requests].AsArray().Items.Add();
                cs.Object.Properties[AttributeSet.Requests].AsArray().Items[0].AsAttributeReference().Value =
                    new AttributeReference(hp.Reference, AttributeSet.PresentValue);

                cs.Object.Properties[AttributeSet.ReliabilityEvaluationInhibit].AsBoolean().Value = true;

                hp.Properties[AttributeSet.Name].AsString().Value = name;
                cs.Object.Properties[AttributeSet.Name].AsString().Value = name;
                // States text is only set when the block reports that it accepts it.
                if (cs.CanSetStatesText)
                {
                    cs.StatesText = EnumSet.OnOff;
                }
                // Only a true argument clears PointsAreFullyMapped. The port model overload passes
                // false, so it leaves the flag unchanged.
                if (unmapApplication)
                {
                    this.Diagram.AsControlSequence().PointsAreFullyMapped = false;
                }

                return cs;
            }

            /// <summary>
            /// Checks all inputs before anything is added. The signal id must be in the port
            /// model's signal list, and the device model must exist with an IO port type. The port
            /// must be an output, and the signal must not be coupled. The signal's class must have
            /// a Slot or SlotA property.
            /// </summary>
            public ControlPointPrimitiveBlock AddControlPoint(string name, Signal signal, IOPortModel portModel)
            {
                portModel.Signals.Where(s => s == signal.SignalId).Any().ThrowOnFalse(() => new Exception("The given signal is not supported by the given port model."));
                this.Diagram.Caf.Device.Model.ThrowOnNull(() => new Exception("Can not map a hardware point without a device model."));
                (this.Diagram.Caf.Device.Model.PortType != PortTypeSet.IO).ThrowOnTrue(() => new Exception("The given port model data type must be IO."));
                (portModel.Type != IOPortTypeSet.Output).ThrowOnTrue(() => new Exception("The given port model is not an output port."));
                signal.Coupling.ThrowOnTrue(() => new Exception(
                    "In order to add a control point that maps to two physical ports, use the AddControlPoint method overload that takes two port models."));
                this.Diagram.Caf.ClassData.GetProperties(signal.ClassId).Where(p =>
                    p.Id == AttributeSet.Slot || p.Id == AttributeSet.SlotA).None()
                    .ThrowOnTrue(() => new Exception("Unable to find a Slot or Slot A attribute on the hardware point."));


                var block = this.AddControlPoint(name, signal, false);

                // Reads the hardware point back through the block's first Requests reference,
                // which the private overload set to the object it created.
                var reference = block.Object.Properties[AttributeSet.Requests].AsArray().Items[0].AsAttributeReference().Value
                    .Reference;

                var hp = this.Diagram.Object.Objects[reference];
                // The slot number can be in 2 properties. Sometimes the property is on the entity itself and
                // sometimes the property is in the base interface referenced inside the entity.
                if (hp.ClassId == ClassSet.DIEntityStatus)
                {
                    // DIEntityStatus always takes SlotA. Other classes use Slot if their class
                    // data lists it, and fall back to SlotA otherwise.
                    hp.Properties[AttributeSet.SlotA].AsUnsignedByte().Value = (byte)portModel.Number.Value;
                }
                else if (hp.Objects.Caf.ClassData.GetProperties(hp.ClassId).Where(p => p.Id.Value == AttributeSet.Slot)
                    .Any())
                {
                    hp.Properties[AttributeSet.Slot].AsUnsignedByte().Value = (byte)portModel.Number.Value;
                }
                else
                {
                    hp.Properties[AttributeSet.SlotA].AsUnsignedByte().Value = (byte)portModel.Number.Value;
                }

                // The device type is set from the port model only after the slot number is
                // written.
                HardwarePoint.SetDeviceType(hp, portModel);

                return block;
            }
        }
    }
}
