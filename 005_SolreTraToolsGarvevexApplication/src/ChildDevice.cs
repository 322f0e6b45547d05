using System;
using System.Collections.Generic;
using System.Linq;
using


SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Useful.Extensions.Exceptions;

namespace SolreTra.Tools.Garvevex.Applications.Controllers
{
    /// <summary>
    /// Any device that is not a root device.
    /// </summary>
    public class ChildDevice : Device
    {

        private DeviceModel model;
        private Caf caf = null;
        private RootDevice parentDevice;

        public override bool IsRoot
        {
            get
            {
                return false;
            }
        }

        public override Object Object { get; protected set; }


        /// <summary>
        /// The device's model.
        /// </summary>
        public override DeviceModel Model
        {
            get
            {
                return model;
            }
            set
            {

                value.ThrowOnNull(() => new Exception("Cannot set a child device model to null."));
                value.CanBeChildDevice.ThrowOnFalse(() => new Exception("The given model cannot be a child device."));
                (value.ClassWhenChild == Object.ClassId).ThrowOnFalse(() => new Exception("The 'class when child' for the model must match the class of the child device."));

                model = value;

                // Properties are written only when the object's class defines them; an absent
                // property reads as null and is skipped.
                if (Object.Properties[AttributeSet.ModelName] != null)
                {
                    Object.Properties[AttributeSet.ModelName].AsString().Value = model.ModelName;
                }

                if (Object.Properties[AttributeSet.AimDeviceIdentifier] != null && model.Guid != null)
                {
                    Object.Properties[AttributeSet.AimDeviceIdentifier].AsHexBinary().Value = new Garvevex.Objects.HexBinary(model.Guid);
                }

                //if this is a rio and we know the device class, set limits for each intrinsic port type
                if (Object.ClassId == ClassSet.Device_NAE_RIO)
                {

                    GetRioDevPortLimitsFromClassData(out int maxAIs, out int maxAOs, out int maxBIs, out int maxBOs);

                    if (Object.Properties[AttributeSet.PortBiCount] != null)
                    {
                        // Each stored count is the number of matching ports on the model capped by
                        // the class-data high limit; e.g. a model with 12 boolean inputs and a
                        // high limit of 8 stores 8. The cast to byte wraps if the model count
                        // exceeds 255 and no limit applies.
                        Object.Properties[AttributeSet.PortBiCount].AsUnsignedByte().Value = (byte)Math.Min(maxBIs,
                            value.IOPorts.Count(p => p.DataType == PortDataTypeSet.Boolean && p.Type == IOPortTypeSet.Input));
                    }

                    if (Object.Properties[AttributeSet.PortAiCount] != null)
                    {
                        Object.Properties[AttributeSet.PortAiCount].AsUnsignedByte().Value = (byte)Math.Min(maxAIs,
                            value.IOPorts.Count(p => p.DataType == PortDataTypeSet.Real && p.Type == IOPortTypeSet.Input));
                    }

                    if (Object.Properties[AttributeSet.PortAoCount] != null)
                    {
                        Object.Properties[AttributeSet.PortAoCount].AsUnsignedByte().Value = (byte)Math.Min(maxAOs,
                            value.IOPorts.Count(p => p.DataType == PortDataTypeSet.Real && p.Type == IOPortTypeSet.Output));
                    }

                    if (Object.Properties[AttributeSet.PortBoCount] != null)
                    {
                        // Mct outputs are counted together with Boolean outputs toward the BO
                        // count, matching how Ports filters them against the same limit.
                        Object.Properties[AttributeSet.PortBoCount].AsUnsignedByte().Value = (byte)Math.Min(maxBOs,
                            value.IOPorts.Count(p => (p.DataType == PortDataTypeSet.Boolean || p.DataType == PortDataTypeSet.Mct) && p.Type == IOPortTypeSet.Output));
                    }
                    }
            }
        }


        public override IEnumerable<HardwarePoint> Points
        {
            get
            {
                foreach (var item in Object.Children)
                {
                    yield return new HardwarePoint(item);
                }
            }
        }


        private void GetRioDevPortLimitsFromClassData(out int maxAIs, out int maxAOs, out int maxBIs, out int maxBOs)
        {

            int DetermineHighLimit(AttributeSet attributeId)
            {
                //determine high limit by class data
                int highLimit = int.MaxValue;
                if (Object.Properties[attributeId] != null)
                {
                    // Falls back to int.MaxValue when the property has no range or high limit, so
                    // the model's own port count is used unchanged.
                    highLimit = Object.Properties[attributeId].AsUnsignedByte().Property?.Range?.HighLimit.AsInteger ?? highLimit;
                }
                return highLimit;
            }

            maxAIs = DetermineHighLimit(AttributeSet.PortAiCount);
            maxAOs = DetermineHighLimit(AttributeSet.PortAoCount);
            maxBIs = DetermineHighLimit(AttributeSet.PortBiCount);
            maxBOs = DetermineHighLimit(AttributeSet.PortBoCount);

        }


        public override IEnumerable<HardwarePort> Ports
        {
            get
            {
                // A child device built from an unrecognised object can have no model, in which
                // case it lists no ports.
                if (Model == null)
                {
                    yield break;
                }

                //if we have a rio, determine ports based on class data limits
                if (Object.ClassId == ClassSet.Device_NAE_RIO)
                {
                    GetRioDevPortLimitsFromClassData(out int maxAIs, out int maxAOs, out int maxBIs, out int maxBOs);

                    foreach (var item in Model.IOPorts)
                    {

                        // Ports whose type or data type matches none of these cases are never
                        // listed for a RIO device, unlike the plain path below, which lists every
                        // model port.
                        switch (item.Type)
                        {
                            case IOPortTypeSet.Input:
                                switch (item.DataType)
                                {
                                    case PortDataTypeSet.Real:
                                        // Ports are kept by number against the class-data limit;
                                        // e.g. with a limit of 4, analog inputs numbered 1 to 4
                                        // are listed and 5 upward are dropped.
                                        if (item.Number <= maxAIs)
                                        {
                                            yield return new HardwarePort(this, item);
                                        }
                                        break;
                                    case PortDataTypeSet.Boolean:
                                        if (item.Number <= maxBIs)
                                        {
                                            yield return new HardwarePort(this, item);
                                        }
                                        break;
                                }

                                break;
                            case IOPortTypeSet.Output:
                                switch (item.DataType)
                                {
                                    case PortDataTypeSet.Real:
                                        if (item.Number <= maxAOs)
                                        {
                                            yield return new HardwarePort(this, item);
                                        }

                                        break;
                                    case PortDataTypeSet.Boolean:
                                    case PortDataTypeSet.Mct:
                                        if (item.Number <= maxBOs)
                                        {
                                            yield return new HardwarePort(this, item);
                                        }

                                        break;
                                }

                                break;
                        }
                    }

                    yield break;
                }

                //otherwise, just use the port as is on the model.
                foreach (var item in Model.IOPorts)
                {
                    yield return new HardwarePort(this, item);
                }
            }
        }

        /// <summary>
        /// Is this device a generic interface.
        /// </summary>
        public bool IsGenericInterface
        {
            get
            {
                if (model == null)
                {
                    return false;
                }

                return model.IsGenericInterface;
            }
        }

        /// <summary>
        /// Return's the generic interface definition for this device, or null if not applicable.
        /// </summary>
        public GenericInterfaces.GenericInterface GenericInterface
        {
            get
            {
                if (!IsGenericInterface)
                {
                    return null;
                }

                // Assumes a generic-interface device carries the adaptive type information with
                // name and revision entries; First throws if either is empty.
                var iO = Object.Properties[AttributeSet.AdAdaptiveTypeInformation].AsStruct();

                string interfaceName = iO.Items[StructElementSet.Name].First().AsString().Value;
                ushort interfaceRevision = iO.Items[StructElementSet.RevisionNumber].First().AsUnsignedShort().Value;

                // The definition is matched on both name and revision; when no model matches, a
                // null model is passed rather than returning null.
                return new GenericInterfaces.GenericInterface(Object, Object.Objects.Caf.GenericInterfaceModels.Where(m => m.InterfaceName == interfaceName && m.InterfaceRevision == interfaceRevision).FirstOrDefault());

            }
        }


        /// <summary>
        /// The bus that this device is installed on.
        /// </summary>
        public Bus ParentBus { get; private set; }

        internal ChildDevice(Caf caf, RootDevice parentDevice, Bus parentBus, Object childDeviceObject)
        {
            Object = childDeviceObject;
            this.caf = caf;
            ParentBus = parentBus;
            this.parentDevice = parentDevice;
            // Unlike the other constructor, this stores the model looked up from the object
            // directly, so no checks run and no properties are written; the model may be null
            // here.
            model = caf.GetDeviceModel(childDeviceObject);
        }


        /// <summary>
        /// Describes how child objects of a device are deleted.
        /// </summary>
        public enum DeleteOption
        {
            /// <summary>
            /// Child objects of the device that is being deleted are reparented to the root device when the device's ports
            /// are programmable slots. Otherwise, the hardware points are deleted together with the device.
            /// </summary>
            MoveHardwarePointsToRootDeviceIfPossible = 0,

            /// <summary>
            /// Child objects of the device that is being deleted are reparented to the root device. If the device's model
            /// is not known or its ports are not programmable slots, an exception is thrown.
            /// </summary>
            MoveHardwarePointsToRootDeviceAndFailIfNotPossible = 1,

            /// <summary>
            /// Deletes the device and all child objects on the device.
            /// </summary>
            DeleteHardwarePoints = 2,
        }


        /// <summary>
        /// Deletes a child device.
        /// </summary>
        /// <param name="preserveSlotAssignments">If false, the physical port assignments of the hardware points are cleared before they are moved.</param>
        /// <param name="deleteOption">How the child objects of the device are handled.</param>
        public void Delete(DeleteOption deleteOption = DeleteOption.MoveHardwarePointsToRootDeviceAndFailIfNotPossible, bool preserveSlotAssignments = false)
        {
            // A device without children is deleted straight away, so a missing model or
            // non-movable ports never causes an exception here.
            if (Object.Children.Any() == false)
            {
                Object.Delete(true);
                return;
            }

            (deleteOption == DeleteOption.MoveHardwarePointsToRootDeviceAndFailIfNotPossible && model == null).ThrowOnTrue(() => new Exception("Unable to delete this child device because the device's model is not known."));
            (deleteOption == DeleteOption.MoveHardwarePointsToRootDeviceAndFailIfNotPossible && model?.PortType != PortTypeSet.ProgrammableSlots).ThrowOnTrue(() => new Exception("Unable to delete this child device because the device's ports cannot be moved."));


            // Deletes the points with the device whenever they cannot be moved: the model is
            // unknown, deletion was asked for, or the ports are not programmable slots under the
            // lenient option. The strict option has already thrown for those cases above.
            if (model == null || deleteOption == DeleteOption.DeleteHardwarePoints || (deleteOption == DeleteOption.MoveHardwarePointsToRootDeviceIfPossible && model.PortType != PortTypeSet.ProgrammableSlots))
            {
                // ToList takes a snapshot first, because deleting a point changes the children
                // that Points enumerates.
                Points.ToList().ForEach(hwp => hwp.Delete());
                Object.Delete(true);
                return;
            }

            //get the parent device
            var relocationTarget = parentDevice.Object;

            //unbind the ports if preserving slot assignments is false
            if (preserveSlotAssignments == false)
            {
                // Port assignments are cleared while the points are still under this device,
                // before they are reparented.
                Points.ToList().ForEach(hwp => hwp.AssignPhysicalPorts(null, null, false));
            }

            //relocate the children
            foreach (var item in Object.Children.ToList())
            {
                // Each child is moved under the root device's object before this device is
                // deleted, so the recursive delete below no longer reaches them.
                item.Parent = relocationTarget;
            }

            Object.Delete(true);
        }

        internal ChildDevice(Caf caf, RootDevice parentDevice, Bus parentBus, Object childDeviceObject, DeviceModel model)
        {
            Object = childDeviceObject;
            this.caf = caf;
            ParentBus = parentBus;
            this.parentDevice = parentDevice;
            // Goes through the Model setter rather than the field, so the null, child-capability
            // and class checks run and the model name, GUID and RIO port counts are written to the
            // object; Object must be assigned first because the setter reads it.
            this.Model = model;
        }
    }
}
