/*
 * Wraps a hardware point object and keeps it in step with the control point and sensor blocks that
 * reference it in every control sequence. Name, description, display precision and units are
 * copied to those blocks, skipping miscellaneous ones. The physical port is stored in one of two
 * ways. On an IO-type device it is a slot number on the point itself. On an attribute-type device
 * it is an object reference held in a property of the parent device. PortDirection comes from the
 * point's BACnet class and drives slot choice, port lookup and validation. AssignPhysicalPorts and
 * Delete both finish by refreshing the fully-mapped flag of each affected diagram.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces;
using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects;
using SolreTra.Tools.Translations;
using SolreTra.Tools.Useful.Exceptions;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Useful.Extensions.Exceptions;
using PropertySet = SolreTra.Tools.Garvevex.Objects.PropertySet;
using ReferenceFormat = SolreTra.Tools.Garvevex.Objects.ReferenceFormat;
using String = System.String;

namespace SolreTra.Tools.Garvevex.Applications.Controllers
{
    public class HardwarePoint : Point
    {
        /// <summary>
        /// BACnet classes grouped as hardware-point classes. The value classes here (AnalogValue,
        /// BinaryValue, MultistateValue) are in neither the input nor the output subset below, so
        /// PortDirection throws for points of those classes.
        /// </summary>
        internal static readonly ClassSet[] BacNetClasses = new[]
        {
            ClassSet.AnalogInput,
            ClassSet.AnalogOutput,
            ClassSet.AnalogValue,
            ClassSet.BinaryInput,
            ClassSet.BinaryOutput,
            ClassSet.BinaryValue,
            ClassSet.MultistateValue,
            ClassSet.Accumulator
        };

        /// <summary>
        /// BACnet classes that PortDirection reports as Input.
        /// </summary>
        internal static readonly ClassSet[] InputBacNetClasses = new[]
        {
            ClassSet.AnalogInput,
            ClassSet.BinaryInput,
            ClassSet.Accumulator
        };

        /// <summary>
        /// BACnet classes that PortDirection reports as Output. Only these can take a second,
        /// coupled port B.
        /// </summary>
        internal static readonly ClassSet[] OutputBacNetClasses = new[]
        {
            ClassSet.AnalogOutput,
            ClassSet.BinaryOutput
        };

        /// <summary>
        /// Writes the port model's device type into the point's DeviceTypeText, cut to the size the
        /// class data declares for that property. For a coupled pair the two types are joined with
        /// a comma. Example: "AB" and "CD" give "AB,CD"; with a declared size of 4 this is stored
        /// as "AB,C".
        /// </summary>
        internal static void SetDeviceType(Object hwPointObject, IIOPortModel portModelA, IIOPortModel portModelB = null)
        {
            // Nothing is written when the point's class has no DeviceTypeText or port A has no
            // device type. Port B's device type is not checked here.
            if (hwPointObject.Properties[AttributeSet.DeviceTypeText] == null || string.IsNullOrWhiteSpace(portModelA.DeviceType))
            {
                return;
            }

            // Falls back to a limit of 20 characters when the class data does not describe the
            // property as a StringProperty.
            int propertyMaxLength = (hwPointObject.Objects.Caf.ClassData.GetProperty(hwPointObject.ClassId, AttributeSet.DeviceTypeText).UniqueProperty.Property as StringProperty)?.Size ?? 20;
            string deviceType = portModelB == null ? portModelA.DeviceType : portModelA.DeviceType + "," + portModelB.DeviceType;
            hwPointObject.Properties[AttributeSet.DeviceTypeText].AsNullableString().Value = deviceType.Length > propertyMaxLength
                ? deviceType.Substring(0, propertyMaxLength)
                : deviceType;
        }

        internal HardwarePoint(Object pointObject)
            : base(pointObject)
        {
        }

        /// <summary>
        /// Setting the name also writes it into ParentAlias of each non-miscellaneous mapped
        /// control point and sensor, so those blocks show the point's current name.
        /// </summary>
        public override string Name
        {
            set
            {
                base.Name = value;
                // MappedControlPoints rescans every control sequence on each enumeration, so each
                // setter call walks the whole model.
                MappedControlPoints.ForEach(cp =>
                {
                    if (cp.IsMiscellaneousControlPoint)
                    {
                        return;
                    }

                    cp.Object.Properties[AttributeSet.ParentAlias].AsString().Value = value;
                });
                MappedSensors.ForEach(s =>
                {
                    if (s.IsMiscellaneousSensor)
                    {
                        return;
                    }

                    s.Object.Properties[AttributeSet.ParentAlias].AsString().Value = value;
                });
            }
        }

        /// <summary>
        /// Mirrors the description onto the underlying objects of each non-miscellaneous mapped
        /// control point and sensor, after the point's own description is set.
        /// </summary>
        public override string Description
        {
            set
            {
                base.Description = value;
                MappedControlPoints.ForEach(cp =>
                {
                    if (cp.IsMiscellaneousControlPoint)
                    {
                        return;
                    }

                    cp.Object.Description = value;
                });
                MappedSensors.ForEach(s =>
                {
                    if (s.IsMiscellaneousSensor)
                    {
                        return;
                    }

                    s.Object.Description = value;
                });
            }
        }

        /// <summary>
        /// Copies the precision to particular ports of the mapped blocks: control point ports whose
        /// ConstName enum member is 7000, and sensor ports whose member is 8000. A null value
        /// passes the base setter, but the (ushort) cast then throws InvalidOperationException as
        /// soon as a matching port is reached.
        /// </summary>
        public override DisplayPrecisionSet? DisplayPrecision
        {
            set
            {
                base.DisplayPrecision = value;
                MappedControlPoints.ForEach(cp =>
                {
                    if (cp.IsMiscellaneousControlPoint)
                    {
                        return;
                    }

                    // Only ports with this ConstName member receive the precision; all other ports
                    // of the control point keep their own value.
                    cp.Ports.Where(p => p.Object.Properties[AttributeSet.ConstName].AsEnum().Value.Member == 7000).ForEach(p =>
                    {
                        p.Object.Properties[AttributeSet.DisplayPrecision].AsEnum().Value = new Garvevex.Objects.Enum((ushort)value);
                    });
                });
                MappedSensors.ForEach(s =>
                {
                    if (s.IsMiscellaneousSensor)
                    {
                        return;
                    }

                    s.Ports.Where(p => p.Object.Properties[AttributeSet.ConstName].AsEnum().Value.Member == 8000).ForEach(p =>
                    {
                        p.Object.Properties[AttributeSet.DisplayPrecision].AsEnum().Value = new Garvevex.Objects.Enum((ushort)value);
                    });
                });
            }
        }

        /// <summary>
        /// Same propagation as DisplayPrecision, applied to the Units attribute: control point
        /// ports with ConstName member 7000 and sensor ports with member 8000. The same null-cast
        /// behaviour applies once a matching port is found.
        /// </summary>
        public override UnitSet? Units
        {
            set
            {
                base.Units = value;
                MappedControlPoints.ForEach(cp =>
                {
                    if (cp.IsMiscellaneousControlPoint)
                    {
                        return;
                    }

                    cp.Ports.Where(p => p.Object.Properties[AttributeSet.ConstName].AsEnum().Value.Member == 7000).ForEach(p =>
                    {
                        p.Object.Properties[AttributeSet.Units].AsEnum().Value = new Garvevex.Objects.Enum((ushort)value);
                    });
                });
                MappedSensors.ForEach(s =>
                {
                    if (s.IsMiscellaneousSensor)
                    {
                        return;
                    }

                    s.Ports.Where(p => p.Object.Properties[AttributeSet.ConstName].AsEnum().Value.Member == 8000).ForEach(p =>
                    {
                        p.Object.Properties[AttributeSet.Units].AsEnum().Value = new Garvevex.Objects.Enum((ushort)value);
                    });
                });
            }
        }

        /// <summary>
        /// Lazy iterator over every control point block, in every control sequence, whose
        /// HardwarePoint equals this point. Nothing is cached, so results reflect the model at
        /// enumeration time. Delete copies it with ToList before removing anything.
        /// </summary>
        public IEnumerable<ControlPointPrimitiveBlock> MappedControlPoints
        {
            get
            {
                foreach (ControlSequence sequence in Object.Objects.Caf.ControlSequences)
                {
                    foreach (ControlPointPrimitiveBlock controlPoint in sequence.Blocks.ControlPoints)
                    {
                        if (controlPoint.HardwarePoint == this)
                        {
                            yield return controlPoint;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Sensor counterpart of MappedControlPoints, with the same lazy full scan on each
        /// enumeration.
        /// </summary>
        public IEnumerable<SensorPrimitiveBlock> MappedSensors
        {
            get
            {
                foreach (ControlSequence sequence in Object.Objects.Caf.ControlSequences)
                {
                    foreach (SensorPrimitiveBlock sensor in sequence.Blocks.Sensors)
                    {
                        if (sensor.HardwarePoint == this)
                        {
                            yield return sensor;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Finds the device wrapper whose object is this point's parent. The root device is tried
        /// first, then child devices on master-slave buses only. Returns null when the parent is
        /// none of these. Because the result follows Object.Parent, it changes as soon as
        /// ChangeParent reparents the point.
        /// </summary>
        public override Device Device
        {
            get
            {
                RootDevice rootDevice = Object.Objects.Caf.Device;
                if (ReferenceEquals(rootDevice.Object, Object.Parent))
                {
                    return rootDevice;
                }

                foreach (ChildDevice child in rootDevice.Buses.Where(b => b.Type == MstpDataLinkBusTypeSet.MasterSlave).SelectMany(bus => bus.Devices))
                {
                    if (ReferenceEquals(child.Object, Object.Parent))
                    {
                        return child;
                    }
                }

                return null;
            }
        }

        /// <summary>
        /// Chooses the attribute that holds port A's number. Returns null on non-IO devices and
        /// when the class lacks a usable slot. Inputs use Slot. Outputs prefer SlotA and fall back
        /// to Slot, so a coupled output class with SlotA/SlotB and a plain output class with Slot
        /// are both handled.
        /// </summary>
        AttributeSet? PrimarySlot
        {
            get
            {
                Device device = Device;

                // A device without a model cannot be classified by port type, so this throws
                // MissingDeviceModelsException rather than returning null.
                device.Model.ThrowOnNull(() => new MissingDeviceModelsException(device.GetMissingModelIdentifier()));
                if (device.Model.PortType != PortTypeSet.IOType)
                {
                    return null;
                }

                var portDirection = PortDirection;
                switch(portDirection)
                {
                case IOPortTypeSet.Input:
                    return Object.Properties[AttributeSet.Slot] == null
                        ? null
                        : AttributeSet.Slot as AttributeSet?;
                case IOPortTypeSet.Output:
                    return Object.Properties[AttributeSet.SlotA] != null
                        ? AttributeSet.SlotA as AttributeSet?
                        : Object.Properties[AttributeSet.Slot] != null
                            ? AttributeSet.Slot as AttributeSet?
                            : null;
                default:
                    throw new InvalidProgramLocationException($"Unexpected entry in IOPortTypeSet: {portDirection.AsString()}.");
                }
            }
        }

        /// <summary>
        /// Attribute that holds port B's number. Only outputs with a SlotB property have one.
        /// Inputs, non-IO devices and output classes without SlotB give null.
        /// </summary>
        AttributeSet? SecondarySlot
        {
            get
            {
                Device device = Device;

                device.Model.ThrowOnNull(() => new MissingDeviceModelsException(device.GetMissingModelIdentifier()));
                if (device.Model.PortType != PortTypeSet.IOType)
                {
                    return null;
                }

                var portDirection = PortDirection;
                switch(portDirection)
                {
                case IOPortTypeSet.Input:
                    return null;
                case IOPortTypeSet.Output:
                    return Object.Properties[AttributeSet.SlotB] != null
                        ? AttributeSet.SlotB as AttributeSet?
                        : null;
                default:
                    throw new InvalidProgramLocationException($"Unexpected entry in IOPortTypeSet: {portDirection.AsString()}.");
                }
            }
        }

        /// <summary>
        /// Records which physical port or ports this point occupies and moves the point under the
        /// device that owns them. IO-type devices accept one port, two ports for a coupled output,
        /// or null to unassign. Attribute-type devices accept only a move to the same attribute on
        /// another device of the same class. allowPartialMappingForCoupledSignal lets a coupled
        /// signal be given port A alone.
        /// </summary>
        public void AssignPhysicalPorts(HardwarePort portA, HardwarePort portB = null, bool allowPartialMappingForCoupledSignal = false)
        {
            Device device = Device;

            device.ThrowOnNull(() => new Exception("Could not find the device object for this hardware point."));
            device.Model.ThrowOnNull(() => new MissingDeviceModelsException(device.GetMissingModelIdentifier()));

            // Port B without port A is rejected before any state changes. Port A without port B is
            // allowed and is treated as a single-port assignment.
            if (portB.IsNotNull() && portA == null)
            {
                throw new Exception("Cannot assign port B unless port A is also being assigned. When assigning ports for a coupled signal, both port A and port B must be provided or must both be null. When assigning ports for a non-coupled signal, port B should be passed as null.");
            }

            // Resets every slot property the class has, not only the ones about to be written.
            // This way a Slot, SlotA or SlotB value from an earlier assignment cannot survive a
            // switch between single and coupled mapping.
            void ClearPointModel()
            {
                if (Object.Properties[AttributeSet.SlotA] != null)
                {
                    Object.Properties[AttributeSet.SlotA].ClearToDefault();
                }
                if (Object.Properties[AttributeSet.Slot] != null)
                {
                    Object.Properties[AttributeSet.Slot].ClearToDefault();
                }
                if (Object.Properties[AttributeSet.SlotB] != null)
                {
                    Object.Properties[AttributeSet.SlotB].ClearToDefault();
                }
            }

            // Reparents only when the device actually differs, so reassigning to a port on the
            // same device leaves Object.Parent untouched.
            void ChangeParent(Device currentDevice, Device destinationDevice)
            {
                if (!currentDevice.Object.Equals(destinationDevice.Object))
                {
                    Object.Parent = destinationDevice.Object;
                }
            }

            // Port A must match the point's direction. Port B, when given, is accepted only if
            // both the point and port B are outputs.
            void ValidateDirection(IOPortTypeSet direction)
            {
                portA.PortModel.Type.ThrowWhenNotEquals(direction, () => new Exception($"This hardware point is an {PortDirectionAsString(direction)} point, but port A is an {PortDirectionAsString(portA.PortModel.Type)} port. The point and port direction must match."));
                if (portB.IsNotNull())
                {
                    direction.ThrowWhenNotEquals(IOPortTypeSet.Output, () => new Exception("Setting port B is only valid for output hardware points that support coupling."));
                    portB.PortModel.Type.ThrowWhenNotEquals(IOPortTypeSet.Output, () => new Exception($"Port B is an {PortDirectionAsString(portB.PortModel.Type)} port. Port B must be an output port since coupling is only supported for output ports."));
                }
            }

            // Each non-miscellaneous mapped sensor (for inputs) or control point (for outputs)
            // must have a signal that port A supports. Miscellaneous blocks are not checked at
            // all.
            void ValidatePorts(IOPortTypeSet direction)
            {
                switch(direction)
                {
                case IOPortTypeSet.Input:
                    foreach (var ms in MappedSensors.Where(ms => !ms.IsMiscellaneousSensor))
                    {
                        Signal signal = ms.Signal;
                        signal.ThrowOnNull(() => new Exception($"Unable to determine the signal on a non-miscellaneous mapped sensor associated with this hardware point."));
                        portA.PortModel.Signals.Contains(signal.SignalId)
                            .ThrowOnFalse(() => new Exception($"A non-miscellaneous sensor associated with this hardware point has a signal that is not supported by the given port A."));
                    }
                    break;
                case IOPortTypeSet.Output:
                    foreach (ControlPointPrimitiveBlock cp in MappedControlPoints.Where(cp => !cp.IsMiscellaneousControlPoint))
                    {
                        Signal signal = cp.Signal;
                        signal.ThrowOnNull(() => new Exception($"Unable to determine the signal on a non-miscellaneous control point associated with this hardware point."));
                        portA.PortModel.Signals.Contains(signal.SignalId)
                            .ThrowOnFalse(() => new Exception($"A non-miscellaneous control point associated with this hardware point has a signal that is not supported by the given port A."));

                        // Two ports require a coupled signal that port B also supports. One port
                        // is rejected for a coupled signal unless
                        // allowPartialMappingForCoupledSignal is set.
                        if (portB.IsNotNull())
                        {
                            signal.Coupling.ThrowOnFalse(() => new Exception("A non-miscellaneous control point associated with this hardware point has a non-coupled signal, but an attempt is being made to assign two ports to this hardware point."));
                            portB.PortModel.Signals.Contains(signal.SignalId)
                                .ThrowOnFalse(() => new Exception($"A non-miscellaneous control point associated with this hardware point has a signal that is not supported by the given port B."));
                        }
                        else if (!allowPartialMappingForCoupledSignal)
                        {
                            signal.Coupling.ThrowOnTrue(() => new Exception($"A non-miscellaneous control point associated with this hardware point has a coupled signal, but an attempt is being made to assign only one port to this hardware point. Coupled signals require two ports."));
                        }
                    }
                    break;
                default:
                    throw new InvalidProgramLocationException($"Unexpected entry in IOPortTypeSet: {direction.AsString()}.");
                }
            }

            // Writes or clears the reference to this point in the device property named by port
            // A's port model. That property may be a plain or a nullable object reference. The
            // reference argument only acts as a switch: null clears the property, and any other
            // value stores this point's own Object.Reference. Using port A's property on the old
            // device is valid because the caller first requires old and new ports to share the
            // same attribute.
            void SetAttributeTypeReference(Device attributeTypeDevice, string reference)
            {
                if (attributeTypeDevice.Object.Properties[portA.PortModel.Property.Value].AsObjectReference() != null)
                {
                    if (reference == null)
                    {
                        attributeTypeDevice.Object.Properties[portA.PortModel.Property.Value].AsObjectReference().ClearToDefault();
                    }
                    else
                    {
                        attributeTypeDevice.Object.Properties[portA.PortModel.Property.Value].AsObjectReference().Value = new SolreTra.Tools.Garvevex.Objects.ObjectReference(Object.Reference);
                    }
                }
                else if (attributeTypeDevice.Object.Properties[portA.PortModel.Property.Value].AsNullableObjectReference() != null)
                {
                    if (reference == null)
                    {
                        attributeTypeDevice.Object.Properties[portA.PortModel.Property.Value].AsNullableObjectReference().ClearToDefault();
                    }
                    else
                    {
                        attributeTypeDevice.Object.Properties[portA.PortModel.Property.Value].AsNullableObjectReference().Value = new SolreTra.Tools.Garvevex.Objects.ObjectReference(Object.Reference);
                    }
                }
                else
                {
                    // Building the detailed message needs translation lookups that may themselves
                    // throw. In that case a generic message is used, so the caller still gets an
                    // exception describing the type mismatch.
                    string message;
                    try
                    {
                        ITranslationSource caftsrc = Object.Objects.Caf.Translations;

                        message = $"Expected attribute '{caftsrc.GetSet((int)EnumSet.Attribute).Get((int)portA.PortModel.Property.Value)}' ({portA.PortModel.Property.Value.AsString()}) on class '{caftsrc.GetSet((int)EnumSet.ObjectType).Get((int)attributeTypeDevice.Object.ClassId)}' ({attributeTypeDevice.Object.ClassId.AsString()}) to be an object reference. This indicates an inconsistency between class data and the device package for device '{portA.Device.Model.ModelName}'.";
                    }
                    catch
                    {
                        message = "Attempting to set a reference for an attribute type port, but the target property was not an object reference.";
                    }
                    throw new Exception(message);
                }
            }

            // IO-type device: the port number is stored in the point's slot attributes.
            if (device.Model.PortType == PortTypeSet.IOType)
            {
                // Unassigning clears the slots and device type text, and moves the point back
                // under the root device. Every diagram using the point is then marked as not fully
                // mapped.
                if (portA == null)
                {
                    ClearPointModel();

                    Object.Properties[AttributeSet.DeviceTypeText]?.ClearToDefault();

                    ChangeParent(device, Object.Objects.Caf.Device);

                    // Builds the distinct set of diagrams that contain a mapped control point or
                    // sensor, so each diagram is updated once even when it holds several of them.
                    foreach (ControlSequence diagram in MappedControlPoints.Select(cp => cp.Diagram.AsControlSequence()).Append(MappedSensors.Select(s => s.Diagram.AsControlSequence())).Distinct())
                    {
                        diagram.PointsAreFullyMapped = false;
                    }
                }
                else
                {
                    // The destination must also be IO-type. A point cannot move from slot-based
                    // storage to reference-based storage.
                    portA.Device.Model.PortType.ThrowWhenNotEquals(PortTypeSet.IOType, () => new Exception("Hardware points on IO-type devices cannot be reassigned to attribute-type devices."));
                    // Direction is taken from the point's BACnet class, not from the ports.
                    // Validation then compares both ports against it.
                    var currentDirection = PortDirection;
                    if (portB.IsNotNull())
                    {
                        // Both coupled ports must be on the same device, because the point can
                        // have only one parent.
                        ReferenceEquals(portA.Device.Object, portB.Device.Object).ThrowOnFalse(() => new Exception("If AssignPhysicalPorts is called with two ports, the ports must be on the same device."));

                        ValidateDirection(currentDirection);
                        ValidatePorts(currentDirection);

                        // Slots are resolved while the point is still under its current device.
                        // PrimarySlot reads Device, which follows the parent, so this has to
                        // happen before ChangeParent.
                        SolreTra.Tools.Garvevex.Constants.AttributeSet? primarySlot = PrimarySlot;
                        primarySlot.ThrowOnNull(() => new Exception("Unable to determine the slot attribute that port A's assignment should be recorded in."));

                        SolreTra.Tools.Garvevex.Constants.AttributeSet? secondarySlot = SecondarySlot;
                        secondarySlot.ThrowOnNull(() => new Exception("Unable to determine the slot attribute that port B's assignment should be recorded in. This hardware point does not support coupling."));

                        // Every check runs before ClearPointModel. A rejected assignment therefore
                        // throws with the existing slot values still intact.
                        Object.Properties[primarySlot.Value].AsUnsignedByte().ThrowOnNull(() => new Exception("This hardware point's primary slot attribute is not an unsigned byte property as expected."));
                        Object.Properties[secondarySlot.Value].AsUnsignedByte().ThrowOnNull(() => new Exception("This hardware point's secondary slot attribute is not an unsigned byte property as expected."));

                        ClearPointModel();

                        // Port numbers are stored as bytes. Example: port A number 3 and port B
                        // number 4 give primary slot 3 and secondary slot 4. A slot value of 0 is
                        // what PhysicalPortA and PhysicalPortB read as unassigned.
                        Object.Properties[primarySlot.Value].AsUnsignedByte().Value = (byte)portA.PortModel.Number.Value;
                        Object.Properties[secondarySlot.Value].AsUnsignedByte().Value = (byte)portB.PortModel.Number.Value;

                        SetDeviceType(Object, portA.PortModel, portB.PortModel);

                        // Reparenting comes after the slots are written. From here on, Device and
                        // PhysicalPortA resolve against port A's device.
                        ChangeParent(device, portA.Device);

                        foreach (ControlSequence diagram in MappedControlPoints.Select(cp => cp.Diagram.AsControlSequence()).Append(MappedSensors.Select(s => s.Diagram.AsControlSequence())).Distinct())
                        {
                            diagram.UpdatePointsAreFullyMapped();
                        }
                    }
                    else
                    {
                        // Single-port path. With allowPartialMappingForCoupledSignal set, this
                        // also assigns port A alone for a coupled output and leaves any secondary
                        // slot cleared.
                        ValidateDirection(currentDirection);
                        ValidatePorts(currentDirection);

                        SolreTra.Tools.Garvevex.Constants.AttributeSet? primarySlot = PrimarySlot;
                        primarySlot.ThrowOnNull(() => new Exception("Unable to determine the slot attribute that port A's assignment should be recorded in."));

                        Object.Properties[primarySlot.Value].AsUnsignedByte().ThrowOnNull(() => new Exception("The primary slot attribute is not an unsigned byte property."));

                        ClearPointModel();

                        // Stores port A's number in Slot or SlotA, whichever PrimarySlot picked
                        // for this class and direction.
                        Object.Properties[primarySlot.Value].AsUnsignedByte().Value = (byte)portA.PortModel.Number.Value;
                        SetDeviceType(Object, portA.PortModel);

                        ChangeParent(device, portA.Device);

                        foreach (ControlSequence diagram in MappedControlPoints.Select(cp => cp.Diagram.AsControlSequence()).Append(MappedSensors.Select(s => s.Diagram.AsControlSequence())).Distinct())
                        {
                            diagram.UpdatePointsAreFullyMapped();
                        }
                    }
                }
            }
            else if (device.Model.PortType == PortTypeSet.AttributeType)
            {
                portB.ThrowOnNotNull(() => new Exception("Hardware points on attribute-type devices do not support coupling. Only the portA parameter should be given."));
                portA.ThrowOnNull(() => new Exception("Unassigning hardware points on attribute-type devices is not supported. Instead, the hardware point should be deleted."));

                // Reads the current port through the parent's referencing property. If the
                // requested port is the same, nothing changes.
                HardwarePort oldPort = PhysicalPortA;
                if (oldPort == portA)
                {
                    return; // No changes are necessary.
                }

                // The destination must be a different device. Moving between attributes on the
                // same device is not supported.
                portA.Device.Equals(Device).ThrowOnTrue(() => new Exception("A hardware point on an attribute-port-type device cannot be associated with a different attribute port on the same device, it can only be moved to the same attribute port on a different device of the same class."));
                portA.PortModel.Property.HasValue.ThrowOnFalse(() => new Exception("The given port model does not specify an attribute."));
                // A move is allowed only to the same class and the same attribute. This keeps port
                // A's property valid on both the old and the new device in the steps below.
                var extension = portA.Device.Object.ClassId != device.Object.ClassId || portA.PortModel.Property != oldPort.PortModel.Property;
                extension.ThrowOnTrue(() => new Exception("In order to move this hardware point to a different device, the destination device class and destination port attribute must be the same as the current device class and current port attribute, respectively."));
                portA.Device.Object.Properties[portA.PortModel.Property.Value].ThrowOnNull(() => new Exception("The attribute specified on the given port model does not exist on the destination port's device."));

                // Order matters. The reference is cleared on the old device, then the point is
                // reparented, then the reference is written on the new device. Afterwards only the
                // new device refers to the point.
                SetAttributeTypeReference(device, null);
                ChangeParent(device, portA.Device);
                SetAttributeTypeReference(portA.Device, Object.Reference);

                SetDeviceType(Object, portA.PortModel);
            }
            else
            {
                throw new Exception("Cannot set the physical port assignments of devices that don't have either IO-type or attribute-type ports.");
            }
        }

        /// <summary>
        /// Gives the point an instance number that is free for its own class and for the first
        /// non-miscellaneous mapped block. A control point is preferred; if there is none, a sensor
        /// is used. Each class is replaced by its BACnet class id when one is defined. The first
        /// free common instance is assigned to the object and returned.
        /// </summary>
        public int MoveToFreeInstance()
        {
            List<ClassSet> listOfClassIdsToCheck = new List<ClassSet>();
            listOfClassIdsToCheck.Add(Object.ClassId);
            // Only the first matching block's class is added, so other mapped blocks do not
            // constrain the choice.
            Object firstMandatoryMappedSensorOrControlPoint = MappedControlPoints.FirstOrDefault(cp => !cp.IsMiscellaneousControlPoint)?.Object;
            if (firstMandatoryMappedSensorOrControlPoint == null)
            {
                firstMandatoryMappedSensorOrControlPoint = MappedSensors.FirstOrDefault(s => !s.IsMiscellaneousSensor)?.Object;
            }
            if (firstMandatoryMappedSensorOrControlPoint != null)
            {
                listOfClassIdsToCheck.Add(firstMandatoryMappedSensorOrControlPoint.ClassId);
            }
            List<ClassSet> updatedListOfClassIdsToCheck = new List<ClassSet>();
            foreach (ClassSet classSet in listOfClassIdsToCheck)
            {
                SolreTra.Tools.Garvevex.Classes.Elements.ObjectClass objectClass = Object.Objects.Caf.ClassData.GetClass(classSet);
                // Example: a point class that maps to BACnet class B, plus a control point class C
                // with no BACnet id, produces the list [B, C]. The instance returned must be free
                // for both.
                ClassSet updatedClassSet = objectClass.BacNetClassId.HasValue ? objectClass.BacNetClassId.Value : classSet;
                updatedListOfClassIdsToCheck.Add(updatedClassSet);
            }
            int freeInstance = Object.Objects.ReferenceCounts.GetNextCommonInstance(updatedListOfClassIdsToCheck.ToArray());
            Object.Instance = freeInstance;
            return freeInstance;
        }

        /// <summary>
        /// Resolves the port that currently holds this point. On IO-type devices it is read from
        /// the slot number; on attribute-type devices from the parent property that references the
        /// point. Returns null for unassigned IO points and for devices of any other port type.
        /// </summary>
        public HardwarePort PhysicalPortA
        {
            get
            {
                Device device = Device;

                device.ThrowOnNull(() => new Exception("Could not find the device object for this hardware point."));
                device.Model.ThrowOnNull(() => new Exception("Can not determine port mappings without a device model."));

                if (device.Model.PortType == PortTypeSet.IOType)
                {
                    byte portNumber;

                    AttributeSet? primarySlot = PrimarySlot;
                    if (primarySlot != null)
                    {
                        portNumber = Object.Properties[primarySlot.Value].AsUnsignedByte().Value;
                    }
                    else
                    {
                        throw new Exception("Unable to identify a slot attribute for physical port A.  This hardware point's class does not have a Slot or Slot A property.  Devices with IO type ports use hardware point classes with Slot properties.");
                    }

                    // Slot value 0 means no port is assigned. AssignPhysicalPorts clears slots to
                    // their defaults when unassigning.
                    if (portNumber == 0)
                    {
                        return null;
                    }

                    var portDirection = PortDirection;
                    IOPortModel portModel;
                    // Port numbers can repeat across data types. Binary, accumulator and pulse
                    // point classes therefore also filter by Boolean, Int or Double. Other classes
                    // match on number and direction only, and the first such port wins.
                    switch(Object.ClassId)
                    {
                    case ClassSet.BinaryInputPoint:
                    case ClassSet.BinaryOutputPoint:
                        portModel = device.Model.IOPorts.Where(port => port.Number == portNumber && port.Type == portDirection && port.DataType == PortDataTypeSet.Boolean).FirstOrDefault();
                        break;
                    case ClassSet.AccumulatorPoint:
                        portModel = device.Model.IOPorts.Where(port => port.Number == portNumber && port.Type == portDirection && port.DataType == PortDataTypeSet.Int).FirstOrDefault();
                        break;
                    case ClassSet.PulsePoint:
                        portModel = device.Model.IOPorts.Where(port => port.Number == portNumber && port.Type == portDirection && port.DataType == PortDataTypeSet.Double).FirstOrDefault();
                        break;
                    default:
                        portModel = device.Model.IOPorts.Where(port => port.Number == portNumber && port.Type == portDirection).FirstOrDefault();
                        break;
                    }
                    
                    // A slot number that matches no port on this device model is reported as
                    // unassigned, not as an error.
                    if (portModel == null)
                    {
                        return null;
                    }

                    return new HardwarePort(device, portModel);
                }

                if (device.Model.PortType == PortTypeSet.AttributeType)
                {
                    string reference = Object.Reference;
                    SolreTra.Tools.Garvevex.Objects.BACoid bacoid = Object.ObjectIdentifier;

                    Object parent = Object.Parent;
                    ClassSet parentClassId = parent.ClassId;
                    // Searches the parent class's configurable properties for an object reference,
                    // plain or nullable and holding a value, that points at this point. A match is
                    // either a fully qualified reference equal to Object.Reference or a BACoid
                    // reference equal to Object.ObjectIdentifier. First takes the earliest match
                    // in the order GetProperties returns.
                    SolreTra.Tools.Garvevex.Classes.Elements.Property property = Helpers.ThrowOnFailure(() => Object.Objects.Caf.ClassData.GetProperties(parentClassId).Where(p => p.Configurable == true).Where(p => parent.Properties[p.Id.Value].AsObjectReference() != null && (parent.Properties[p.Id.Value].AsObjectReference().Value.Reference.Format == ReferenceFormat.FullyQualified && parent.Properties[p.Id.Value].AsObjectReference().Value.Reference.AsFullyQualifiedReference().Value == reference || parent.Properties[p.Id.Value].AsObjectReference().Value.Reference.Format == ReferenceFormat.BACoid && parent.Properties[p.Id.Value].AsObjectReference().Value.Reference.AsBACoidReference().Value == bacoid) || parent.Properties[p.Id.Value].AsNullableObjectReference() != null && (parent.Properties[p.Id.Value].AsNullableObjectReference().Value.HasValue && (parent.Properties[p.Id.Value].AsNullableObjectReference().Value.Value.Reference.Format == ReferenceFormat.FullyQualified && parent.Properties[p.Id.Value].AsNullableObjectReference().Value.Value.Reference.AsFullyQualifiedReference().Value == reference || parent.Properties[p.Id.Value].AsNullableObjectReference().Value.Value.Reference.Format == ReferenceFormat.BACoid && parent.Properties[p.Id.Value].AsNullableObjectReference().Value.Value.Reference.AsBACoidReference().Value == bacoid))).First(), () => new Exception("Unable to find a property on the parent device that references this hardware point."));
                    SolreTra.Tools.Garvevex.Constants.AttributeSet attribute = property.Id.Value;
                    // The attribute of the matching property selects the port model. Each
                    // attribute-type port is identified by the attribute it is stored in.
                    IOPortModel portModel = device.Model.IOPorts.Where(p => p.Property == attribute).FirstOrDefault();

                    portModel.ThrowOnNull(() => new Exception("Could not find a port with the expected attribute id."));

                    return new HardwarePort(device, portModel);
                }

                return null;
            }
        }

        /// <summary>
        /// Coupled second port. It exists only on IO-type devices for outputs whose class has
        /// SlotB. Unlike port A there is no data-type filter, and a missing slot or a missing
        /// matching port gives null instead of throwing.
        /// </summary>
        public HardwarePort PhysicalPortB
        {
            get
            {
                Device device = Device;

                device.ThrowOnNull(() => new Exception("Could not find the device object for this hardware point."));
                device.Model.ThrowOnNull(() => new Exception("Can not determine port mappings without a device model."));

                if (device.Model.PortType == PortTypeSet.IOType)
                {
                    // primarySlot here holds the SecondarySlot result, which is SlotB or null.
                    var primarySlot = SecondarySlot;
                    if (primarySlot == null)
                    {
                        return null;
                    }

                    if (Object.Properties[primarySlot.Value] == null)
                    {
                        return null;
                    }

                    byte portNumber = Object.Properties[primarySlot.Value].AsUnsignedByte().Value;
                    if (portNumber == 0)
                    {
                        return null;
                    }

                    var portDirection = PortDirection;
                    IOPortModel portModel = device.Model.IOPorts.Where(port => port.Number == portNumber && port.Type == portDirection).FirstOrDefault();
                    
                    if (portModel == null)
                    {
                        return null;
                    }

                    return new HardwarePort(device, portModel);
                }

                return null;
            }
        }

        /// <summary>
        /// For generic-interface devices, finds this point's entry in the device's SabdiPoints list
        /// by matching its BACoid. It then returns the point template whose Id equals that entry's
        /// ObjectId string from the interface model. Returns null when no entry matches, the id is
        /// empty, the interface has no model, or no template has that id.
        /// </summary>
        public GenericPointModel GenericPointModel
        {
            get
            {
                if (Device.Model.IsGenericInterface)
                {
                    var myBacoid = Object.ObjectIdentifier;

                    var points = ((Device.Object.Properties[AttributeSet.SabdiPoints].AsArray()) as Garvevex.Objects.PropertyHandlers.GenericListPropertyHandler).Items as IEnumerable<Garvevex.Objects.PropertyHandlers.PropertyHandler>;
                    string sabdiId = "";
                    foreach (var point in points)
                    {
                        var pointStruct = point.AsStruct() as Garvevex.Objects.PropertyHandlers.GenericStructPropertyHandler;
                        var bacoid = pointStruct.Items[StructElementSet.ElementReference].FirstOrDefault()?.AsBACoid();
                        // An entry without an element reference makes the list unreadable, so this
                        // throws instead of skipping it. Such an entry throws even when the
                        // matching entry comes later in the list.
                        if (bacoid is null) throw new System.IO.InvalidDataException("PropertyHandler is in an invalid state: no Items[ElementReference] (Bacoid missing)");
                        if (myBacoid == bacoid.Value)
                        {
                            sabdiId = pointStruct.Items[StructElementSet.ObjectId].FirstOrDefault()?.AsString().Value;
                            if (sabdiId is null) throw new System.IO.InvalidDataException("PropertyHandler is in an invalid state: no Items[ObjectId] (sbadi Id missing)");
                            break;
                        }

                    }

                    // sabdiId stays "" when no entry matched. An empty id found on the matched
                    // entry is treated the same way and skips the template lookup.
                    if (!String.IsNullOrEmpty(sabdiId))
                    {
                        var genericInterface = (Device as ChildDevice).GenericInterface;
                        if (genericInterface.InterfaceModel != null)
                        {

                            return genericInterface.InterfaceModel.PointTemplates.FirstOrDefault(pt => pt.Id == sabdiId);
                        }
                    }

                }
                return null;
            }
        }

        /// <summary>
        /// On generic-interface devices, wraps each direct child of the analog, enum or string
        /// attribute classes. A new list is built on each access. Other devices always get an empty
        /// sequence.
        /// </summary>
        public IEnumerable<ExtensionAttributePoint> ExtensionAttributes
        {
            get
            {
                if (Device.Model.IsGenericInterface)
                {
                    List<ExtensionAttributePoint> points = new List<ExtensionAttributePoint>();
                    foreach (var child in Object.Children)
                    {
                        if (child.ClassId == ClassSet.AnalogAttribute || child.ClassId == ClassSet.EnumAttribute || child.ClassId == ClassSet.StringAttribute)
                        {
                            points.Add(new ExtensionAttributePoint(child));
                        }
                    }
                    return points;

                }
                return Enumerable.Empty<ExtensionAttributePoint>();
            }
        }

        /// <summary>
        /// Non-IO devices always count as mapped. An output with at least one coupled
        /// non-miscellaneous control point needs both ports resolved; any other point needs port A
        /// only. Example: a coupled output with slot A set and slot B at 0 has PhysicalPortB null,
        /// so IsMapped is false.
        /// </summary>
        public bool IsMapped
        {
            get
            {
                bool isCoupled = false;
                if (Device.Model.PortType != PortTypeSet.IOType)
                {
                    return true;
                }
                if (PortDirection == IOPortTypeSet.Output)
                {
                    foreach (var cp in MappedControlPoints.Where(cp => !cp.IsMiscellaneousControlPoint))
                    {
                        // Stops at the first coupled signal; one is enough to require port B.
                        if (cp.Signal.Coupling)
                        {
                            isCoupled = true;
                            break;
                        }
                    }
                }
                if (isCoupled)
                {
                    return (PhysicalPortA != null && PhysicalPortB != null);
                }
                else
                {
                    return (PhysicalPortA != null);
                }
                
            }
        }

        /// <summary>
        /// Input for AnalogInput, BinaryInput and Accumulator. Output for AnalogOutput and
        /// BinaryOutput. Throws when the class has no BACnet class or one outside both lists.
        /// </summary>
        IOPortTypeSet PortDirection
        {
            get
            {
                Object.Class.BacNetClassId.HasValue.ThrowOnFalse(() => new Exception("The direction of this hardware point cannot be determined because it does not have a specified BACnet class."));

                if (InputBacNetClasses.Contains(Object.Class.BacNetClassId.Value))
                {
                    return IOPortTypeSet.Input;
                }

                if (OutputBacNetClasses.Contains(Object.Class.BacNetClassId.Value))
                {
                    return IOPortTypeSet.Output;
                }

                throw new Exception("The BACnet class of this hardware point is not a known input or output class.");
            }
        }

        /// <summary>
        /// Equality is identity of the underlying model object. Two HardwarePoint wrappers created
        /// separately around the same Object are equal. The == checks in MappedControlPoints and
        /// MappedSensors rely on this when they match blocks to points.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (obj == null)
            {
                return false;
            }

            HardwarePoint point = obj as HardwarePoint;
            // The overloaded == with a null left operand returns from its null checks without
            // calling Equals, so this test does not recurse.
            if ((HardwarePoint)null == point)
            {
                return false;
            }

            return Object.Equals(point.Object);
        }

        /// <summary>
        /// Hashes the underlying Object, matching Equals, so equal wrappers land in the same hash
        /// bucket.
        /// </summary>
        public override int GetHashCode()
        {
            return Object.GetHashCode();
        }

        /// <summary>
        /// Two nulls are equal, one null is unequal, and otherwise the comparison goes to Equals on
        /// the underlying Object.
        /// </summary>
        public static bool operator ==(HardwarePoint a, HardwarePoint b)
        {
            if (ReferenceEquals(a, null) && ReferenceEquals(b, null))
            {
                return true;
            }

            if (ReferenceEquals(a, null) || ReferenceEquals(b, null))
            {
                return false;
            }

            return a.Equals(b);
        }

        public static bool operator !=(HardwarePoint a, HardwarePoint b)
        {
            return !(a == b);
        }

        /// <summary>
        /// Removes the point together with everything tied to it. That includes its SabdiPoints
        /// entries on generic-interface devices, its model object, and every mapped control point
        /// and sensor block. The diagrams that held those blocks then get their fully-mapped flag
        /// recomputed.
        /// </summary>
        public void Delete()
        {
            // The lazy mapped collections are copied to lists first, so deleting blocks does not
            // change what is being iterated.
            List<ControlPointPrimitiveBlock> mappedControlPoints = MappedControlPoints.ToList();
            List<SensorPrimitiveBlock> mappedSensors = MappedSensors.ToList();
            IEnumerable<ControlSequence> diagrams = mappedControlPoints.Select(cp => cp.Diagram.AsControlSequence()).Append(mappedSensors.Select(s => s.Diagram.AsControlSequence())).Distinct();

            if (Device.Model.IsGenericInterface)
            {
                var pointsToRemove = new List<int>();
                var points = ((Device.Object.Properties[AttributeSet.SabdiPoints].AsArray()) as Garvevex.Objects.PropertyHandlers.GenericListPropertyHandler).Items;

                // Entries belonging to the point itself or to any of its descendants, such as
                // extension attribute children, are matched by BACoid read from the first struct
                // item of each entry.
                var pointsBacoids = new HashSet<BACoid>(Object.Descendants.Select(c => c.ObjectIdentifier).Append(Object.ObjectIdentifier));
                for (int i = 0; i < points.Count; i++)
                {
                    if (pointsBacoids.Contains(((points[i].AsStruct()) as Garvevex.Objects.PropertyHandlers.GenericStructPropertyHandler).Items[0].AsBACoid().Value))
                    {
                        pointsToRemove.Add(i);
                    }
                }

                // reverse the order to go from biggest to smaller indexes
                pointsToRemove.Reverse();
                // Example: matches at indices 1 and 4 are removed as 4 then 1. Removing 4 does not
                // shift index 1, so the right entry is still removed.
                foreach (var idxRm in pointsToRemove)
                {
                    points.RemoveAt(idxRm);
                }
            }

            // The model object is deleted before the blocks. The diagrams are refreshed last, once
            // every block is gone.
            Object.Delete(true);
            mappedControlPoints.ForEach(mcp => mcp.Delete());
            mappedSensors.ForEach(ms => ms.Delete());

            foreach (ControlSequence diagram in diagrams)
            {
                diagram.UpdatePointsAreFullyMapped();
            }
        }

        public override string ToString()
        {
            return "Hardware Point: " + Name;
        }

        /// <summary>
        /// Lower-case direction words used inside the validation messages. Any value other than
        /// Input or Output throws.
        /// </summary>
        internal static string PortDirectionAsString(IOPortTypeSet direction)
        {
            switch(direction)
            {
            case IOPortTypeSet.Input:  return "input";
            case IOPortTypeSet.Output: return "output";
            default:                   throw new InvalidProgramLocationException($"Unexpected entry in IOPortTypeSet: {direction.AsString()}.");
            }
        }
    }
}
