/*
 * Creates control point blocks in a control sequence diagram and, for each, a matching hardware
 * point object on a device, then links the two. The first overload maps a non-coupled signal to
 * one output port of a child device, and its port type decides how the port is bound: a slot
 * number written on the point for Value ports, or a reference written into a device attribute for
 * ObjectReference ports. The second overload maps a coupled signal to two output ports of the root
 * device. Every path validates its inputs first and then builds the block the same way, with the
 * same instance number shared between block and point.
 */
using SolreTra.Tools.Garvevex.Classes;
using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects;
using SolreTra.Tools.Garvevex.Objects.PropertyHandlers;
using SolreTra.Tools.Plugins;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Useful.Extensions.Exceptions;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SolreTra.Tools.Garvevex.Applications.Controllers {
    public partial class Diagram {
        public partial class BlockList : IEnumerable<Block> {

            /// <summary>
            /// Maps a non-coupled signal to one output port of a child device. Every check runs
            /// before anything is added, so a failed check leaves the diagram unchanged.
            /// </summary>
            public ControlPointPrimitiveBlock AddControlPoint(string name, Signal signal, ChildDevice childDevice, IOPortModel portModel) {

                // POSSIBLE CHILD DEVICE PORT TYPES
                // 1.  Value
                // 2.  Object Reference

                // Control Sequence Diagrams are the only diagrams supported by design tools.
                ExceptionHandlingExtensions.ThrowOnFalse(Diagram.Object.ClassId == ClassSet.ControlSequence_575, () => { return new Exception("Control points can only be added to a control sequence."); });
                // Later steps read ControlPointPortClass.Value with no further check, so a null
                // port class must fail here.
                ExceptionHandlingExtensions.ThrowOnNull(signal.ControlPointPortClass, () => { return new Exception("The given signal does not have a specified control point port class."); });

                // The port model must list this signal's id; for example, if its Signals holds
                // only 1 and 2, a signal with id 3 is rejected.
                ExceptionHandlingExtensions.ThrowOnFalse(portModel.Signals.Where(s => s == signal.SignalId).Any(), () => { return new Exception("The given signal is not supported by the given port model."); });
                ExceptionHandlingExtensions.ThrowOnTrue(portModel.Type != IOPortTypeSet.Output, () => { return new Exception("The given port model is not an output port."); });
                // Coupled signals need two slot numbers, which only the two-port overload writes.
                ExceptionHandlingExtensions.ThrowOnTrue(signal.Coupling == true, () => { return new Exception("In order to add a control point that maps to two physical ports, use the AddControlPoint method overload that takes two port models."); });

                if (childDevice.Model.PortType == PortTypeSet.Value) {
                    // The slot attribute chosen further down must exist on the hardware point's
                    // class, so a class with neither Slot nor Slot A fails before any block is
                    // created.
                    ExceptionHandlingExtensions.ThrowOnTrue(Diagram.Caf.ClassData.GetProperties(signal.ClassId).Where(p => p.Id == AttributeSet.Slot_519 || p.Id == AttributeSet.Slot_A_990).None(), () => { return new Exception("Unable to find a Slot or Slot A attribute on the hardware point."); });

                    // The new block goes into the ControlPoints folder of this list.
                    var block = Add(ClassSet.ControlPoint_555, FolderNameSet.ControlPoints).AsControlPointPrimitive();
                    (block.Object.Properties[AttributeSet.SignalsSupported_4126].AsArray() as GenericListPropertyHandler).Items.Add((ushort)signal.SignalId);
                    block.AddPort(signal.ControlPointPortClass.Value, (AttributeSet)7000);
                    block.AddPort(ClassSet.BLoadValue_526, AttributeSet.OV_86).Object.SetDefaultsForAttributeAssociatedObjects();

                    (block.Object.Properties[AttributeSet.Limits_3398].AsArray() as GenericListPropertyHandler).Items.Clear();
                    (block.Object.Properties[AttributeSet.Limits_3398].AsArray() as GenericListPropertyHandler).Items.Add();

                    // Limits was cleared and given exactly one entry, so Last() is that new entry,
                    // and it is set to 0.
                    var limits = (block.Object.Properties[AttributeSet.Limits_3398].AsArray() as GenericListPropertyHandler).Items.Last();
                    limits.AsFloat().Value = 0;

                    // The same instance number is given to the block and to the hardware point
                    // created next, so the pair share it.
                    var instance = Diagram.Object.Objects.GetNextCommonInstance(ClassSet.ControlPoint_555, signal.ClassId);
                    block.Instance = instance;

                    // The hardware point is created under the child device, and the signal then
                    // writes its own properties onto it.
                    var hardwarePoint = childDevice.Object.Add(signal.ClassId, instance);
                    signal.WriteProperties(hardwarePoint);

                    (block.Object.Properties[AttributeSet.Input_3672].AsArray() as GenericListPropertyHandler).Items.Add();
                    (block.Object.Properties[AttributeSet.Input_3672].AsArray() as GenericListPropertyHandler).Items[0].AsAttributeReference().Value = new AttributeReference(hardwarePoint.Reference, AttributeSet.PresentValue_85);

                    // The block's Input list now points at the hardware point's PresentValue, and
                    // the block is enabled.
                    block.Object.Properties[AttributeSet.Enable_4127].AsBoolean().Value = true;

                    // A BinaryOutput point always uses Slot A; any other class uses Slot when that
                    // property exists and Slot A otherwise. For example, an analog class with only
                    // Slot A gets Slot A.
                    var attribute = (hardwarePoint.ClassId == ClassSet.BinaryOutput_241 ? AttributeSet.Slot_A_990 : hardwarePoint.Properties[AttributeSet.Slot_519] != null ? AttributeSet.Slot_519 : AttributeSet.Slot_A_990);
                    // The port number is cast to a byte, so in the default unchecked context a
                    // number above 255 wraps; a null Number throws here.
                    hardwarePoint.Properties[attribute].AsUnsignedByte().Value = (byte)portModel.Number.Value;
                    // The hardware point and the block get the same name.
                    hardwarePoint.Properties[AttributeSet.ObjectName_2390].AsString().Value = name;
                    block.Object.Properties[AttributeSet.ObjectName_2390].AsString().Value = name;

                    // The device type of the hardware point is set from the single port model.
                    Controllers.HardwarePoint.SetDeviceType(hardwarePoint, portModel);

                    // States text is set only when the block allows it.
                    if (block.CanSetStatesText)
                        block.StatesText = EnumSet.DefaultNoYes_649;

                    return block;

                } else if (childDevice.Model.PortType == PortTypeSet.ObjectReference) {

                    // For ObjectReference devices, the port model's Property must name an existing
                    // attribute on the child device, because that attribute will hold the
                    // reference to the new hardware point.
                    ExceptionHandlingExtensions.ThrowOnTrue(childDevice.Object.Properties[portModel.Property.Value] == null, () => { return new Exception("The given port's attribute id does not exist as an attribute on the child device."); });
                    // Every bit of 22 must be set in the handler type: 23 & 22 = 22 passes, while
                    // 6 & 22 = 6 fails.
                    ExceptionHandlingExtensions.ThrowOnFalse(((int)childDevice.Object.Properties[portModel.Property.Value].HandlerType & 22) == 22, () => { return new Exception("The given port's attribute id matches an attribute on the child device that is not an object reference."); });

                    // The block is built exactly as in the Value branch.
                    var block = Add(ClassSet.ControlPoint_555, FolderNameSet.ControlPoints).AsControlPointPrimitive();
                    (block.Object.Properties[AttributeSet.SignalsSupported_4126].AsArray() as GenericListPropertyHandler).Items.Add((ushort)signal.SignalId);
                    block.AddPort(signal.ControlPointPortClass.Value, (AttributeSet)7000);
                    block.AddPort(ClassSet.BLoadValue_526, AttributeSet.OV_86).Object.SetDefaultsForAttributeAssociatedObjects();

                    (block.Object.Properties[AttributeSet.Limits_3398].AsArray() as GenericListPropertyHandler).Items.Clear();
                    (block.Object.Properties[AttributeSet.Limits_3398].AsArray() as GenericListPropertyHandler).Items.Add();

                    var limits = (block.Object.Properties[AttributeSet.Limits_3398].AsArray() as GenericListPropertyHandler).Items.Last();
                    limits.AsFloat().Value = 0;

                    var instance = Diagram.Object.Objects.GetNextCommonInstance(ClassSet.ControlPoint_555, signal.ClassId);
                    block.Instance = instance;

                    // The hardware point is still created under the child device, using the shared
                    // instance.
                    var hardwarePoint = childDevice.Object.Add(signal.ClassId, instance);
                    signal.WriteProperties(hardwarePoint);

                    (block.Object.Properties[AttributeSet.Input_3672].AsArray() as GenericListPropertyHandler).Items.Add();
                    (block.Object.Properties[AttributeSet.Input_3672].AsArray() as GenericListPropertyHandler).Items[0].AsAttributeReference().Value = new AttributeReference(hardwarePoint.Reference, AttributeSet.PresentValue_85);

                    // After enabling, the device's port attribute is pointed at the hardware
                    // point, tried as a nullable reference first and then as a plain one. Unlike
                    // the Value branch, no slot number is written on the point here.
                    block.Object.Properties[AttributeSet.Enable_4127].AsBoolean().Value = true;

                    if (childDevice.Object.Properties[portModel.Property.Value].AsNullableObjectReference() != null)
                        childDevice.Object.Properties[portModel.Property.Value].AsNullableObjectReference().Value = new ObjectReference?(new ObjectReference(hardwarePoint.Reference));
                    else if (childDevice.Object.Properties[portModel.Property.Value].AsObjectReference() != null)
                        childDevice.Object.Properties[portModel.Property.Value].AsObjectReference().Value = new ObjectReference(hardwarePoint.Reference);
                    else
                        throw new Exception("Unable to add a control point at the given port model's specified attribute, because the attribute is not an object reference on the device.");

                    // Both objects get the same name here as well.
                    hardwarePoint.Properties[AttributeSet.ObjectName_2390].AsString().Value = name;
                    block.Object.Properties[AttributeSet.ObjectName_2390].AsString().Value = name;

                    Controllers.HardwarePoint.SetDeviceType(hardwarePoint, portModel);

                    if (block.CanSetStatesText)
                        block.StatesText = EnumSet.DefaultNoYes_649;

                    return block;

                } else {
                    // Port types other than Value and ObjectReference are rejected only after the
                    // shared checks have passed.
                    throw new Exception("Unsupported port model data type.");
                }
            }

            /// <summary>
            /// Maps a coupled signal to two distinct output ports. The hardware point is created on
            /// the root device of the diagram's Caf, not on a child device.
            /// </summary>
            public ControlPointPrimitiveBlock AddControlPoint(string name, Signal signal, IOPortModel portModelA, IOPortModel portModelB) {

                // The root device is read once and used both for the model checks and as the owner
                // of the new hardware point.
                var rootDevice = this.Diagram.Caf.Device;

                // Control Sequence Diagrams are the only diagrams supported by design tools.
                ExceptionHandlingExtensions.ThrowOnFalse(Diagram.Object.ClassId == ClassSet.ControlSequence_575, () => { return new Exception("Control points can only be added to a control sequence."); });
                ExceptionHandlingExtensions.ThrowOnNull(signal.ControlPointPortClass, () => { return new Exception("The given signal does not have a specified control point port class."); });

                ExceptionHandlingExtensions.ThrowOnFalse(portModelA.Signals.Where(s => s == signal.SignalId).Any(), () => { return new Exception("The given signal is not supported by the given port model (A)."); });
                ExceptionHandlingExtensions.ThrowOnFalse(portModelB.Signals.Where(s => s == signal.SignalId).Any(), () => { return new Exception("The given signal is not supported by the given port model (B)."); });
                ExceptionHandlingExtensions.ThrowOnTrue(portModelA.Type != IOPortTypeSet.Output, () => { return new Exception("The given port model (A) is not an output port."); });
                ExceptionHandlingExtensions.ThrowOnTrue(portModelB.Type != IOPortTypeSet.Output, () => { return new Exception("The given port model (B) is not an output port."); });

                // Equal port numbers are rejected, since both slots would name one port.
                ExceptionHandlingExtensions.ThrowOnTrue(portModelA.Number == portModelB.Number, () => { return new Exception("Port A and port B cannot be the same port."); });
                // Only signals marked for coupling are accepted, the reverse of the check in the
                // single-port overload.
                ExceptionHandlingExtensions.ThrowOnFalse(signal.Coupling == true, () => { return new Exception("The given signal does not support coupling."); });
                // The model must be present before its PortType is read on the next line.
                ExceptionHandlingExtensions.ThrowOnNull(rootDevice.Model, () => { return new Exception("Can not map a hardware point without a device model."); });
                // Only Value-type root devices take coupled signals, because the ports are bound
                // through the Slot A and Slot B numbers.
                ExceptionHandlingExtensions.ThrowOnFalse(rootDevice.Model.PortType == PortTypeSet.Value, () => { return new Exception("This device does not support coupled signals."); });

                // Block creation, signal list, ports, limits, instance and input link follow the
                // same steps as the single-port overload.
                var block = Add(ClassSet.ControlPoint_555, FolderNameSet.ControlPoints).AsControlPointPrimitive();
                (block.Object.Properties[AttributeSet.SignalsSupported_4126].AsArray() as GenericListPropertyHandler).Items.Add((ushort)signal.SignalId);
                block.AddPort(signal.ControlPointPortClass.Value, (AttributeSet)7000);
                block.AddPort(ClassSet.BLoadValue_526, AttributeSet.OV_86).Object.SetDefaultsForAttributeAssociatedObjects();

                (block.Object.Properties[AttributeSet.Limits_3398].AsArray() as GenericListPropertyHandler).Items.Clear();
                (block.Object.Properties[AttributeSet.Limits_3398].AsArray() as GenericListPropertyHandler).Items.Add();

                var limits = (block.Object.Properties[AttributeSet.Limits_3398].AsArray() as GenericListPropertyHandler).Items.Last();
                limits.AsFloat().Value = 0;

                var instance = Diagram.Object.Objects.GetNextCommonInstance(ClassSet.ControlPoint_555, signal.ClassId);
                block.Instance = instance;

                // The hardware point belongs to the root device and shares the block's instance
                // number.
                var hardwarePoint = rootDevice.Object.Add(signal.ClassId, instance);
                signal.WriteProperties(hardwarePoint);

                (block.Object.Properties[AttributeSet.Input_3672].AsArray() as GenericListPropertyHandler).Items.Add();
                (block.Object.Properties[AttributeSet.Input_3672].AsArray() as GenericListPropertyHandler).Items[0].AsAttributeReference().Value = new AttributeReference(hardwarePoint.Reference, AttributeSet.PresentValue_85);

                // After enabling, port A's number goes into Slot A and port B's into Slot B; for
                // example, ports 3 and 4 give Slot A = 3 and Slot B = 4.
                block.Object.Properties[AttributeSet.Enable_4127].AsBoolean().Value = true;

                (hardwarePoint.Properties[AttributeSet.Slot_A_990].AsUnsignedByte()).Value = (byte)portModelA.Number.Value;
                (hardwarePoint.Properties[AttributeSet.Slot_B_991].AsUnsignedByte()).Value = (byte)portModelB.Number.Value;
                hardwarePoint.Properties[AttributeSet.ObjectName_2390].AsString().Value = name;
                block.Object.Properties[AttributeSet.ObjectName_2390].AsString().Value = name;

                // The device type is set from both port models.
                Controllers.HardwarePoint.SetDeviceType(hardwarePoint, portModelA, portModelB);

                if (block.CanSetStatesText)
                    block.StatesText = EnumSet.DefaultNoYes_649;

                // The caller receives the block; the hardware point is reachable through the
                // block's Input reference.
                return block;
            }
        }
    }
}
