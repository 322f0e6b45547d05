using System;
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Useful.Extensions.Exceptions;
using Object = SolreTra.Tools.Garvevex.Objects.Object;
using Enum = SolreTra.Tools.Garvevex.Objects.Enum;
using IValue = SolreTra.Tools.Garvevex.Objects.Elements.IValue;
namespace SolreTra.Tools.Garvevex.Applications.Controllers
{
    /// <summary>
    ///     This class represents a root device in a CAF file.  A root device is the highest-level
    ///     device in a construction tool hierarchy.
    /// </summary>
    public class RootDevice : Device
    {
        /// <summary>
        ///     Gets a value indicating whether or not the device is a root
        ///     device.
        /// </summary>
        /// <value>
        ///     True if the device is a root
        ///     device.
        /// </value>
        public override bool IsRoot => true;

        /// <summary>
        ///     Gets or sets the object that represents the device.
        /// </summary>
        /// <value>
        ///     The Object that represents
        ///     the device.
        /// </value>
        /// <remarks>
        ///     If the setter is used, it is
        ///     important that all of the reference instance numbers have
        ///     been assigned.  They must be unique within the device.  If
        ///     they are not set, the results are not deterministic and may
        ///     not yield the expected results.
        /// </remarks>
        public override Object Object { get; protected set; }

        private DeviceModel model { get; set; }

        /// <summary>
        ///     Gets the family of the devices represented, also known as 'DMCS'.
        /// </summary>
        /// <value>
        ///     An Integer representing the family of
        ///     the devices represented.
        /// </value>
        public int Family => this.Object.Properties[AttributeSet.DeviceFamily].AsUnsignedByte().Value;

        /// <summary>
        ///     Gets the version of the devices represented, also known as 'ACS'.
        /// </summary>
        /// <value>
        ///     An Integer representing the version of
        ///     the devices represented.
        /// </value>
        public int Version => this.Object.Properties[AttributeSet.DeviceVersion].AsUnsignedByte().Value;

        /// <summary>
        ///     Gets the device model that describes this device.
        /// </summary>
        /// <value>
        ///     The device model that
        ///     describes this device.
        /// </value>
        /// <remarks>
        ///     If the device model is assigned using
        ///     the setter and no missing model exception is thrown, then it
        ///     may be assumed that the child bus analysis will yield the same
        ///     models for all of them.
        ///     <para />
        ///     Assigning a model to this device causes the underlying Object
        ///     to be deleted and re-assigned.  External components which
        ///     made use of it will no longer function.  The new object is
        ///     stored in the Object property; references held elsewhere
        ///     are not updated.
        /// </remarks>
        public override DeviceModel Model
        {
            get => this.model;
            set
            {
                // Clearing the model resets the stored model name but leaves the object, buses and
                // children as they are. From then on Buses reads the object's children.
                if (value == null)
                {
                    this.model = value;
                    this.Object.Properties[AttributeSet.DeviceModelName].AsString().ClearToDefault();
                    return;
                }

                // These checks come before any change to the object, so an invalid model leaves
                // the device untouched.
                value.CanBeRootDevice.ThrowOnFalse(() => new Exception("The given device model cannot be a root device."));
                value.ModelName.ThrowOnNull(() => new Exception("The assigned model must have a model name defined."));
                (value.ModelName == string.Empty).ThrowOnTrue(() => new Exception("The assigned model must have a model name defined.  The given model name was blank."));
                value.ClassWhenRoot.ThrowOnNull(() => new Exception("The model is missing the class to be used when the device is root."));

                (value.DMCSVersion == this.Family).ThrowOnFalse(() => new Exception("The given device model family (DMCS) must not be different from the current device's family."));
                (value.ACSVersion == this.Version).ThrowOnFalse(() => new Exception("The given device family (ACS) must not be different from the current device's version."));

                // Every child device on every bus is checked, and the display model is looked up
                // too, before anything throws. The caller then gets one exception that lists all
                // missing models instead of finding them one at a time. No object has been changed
                // yet when that exception is thrown.
                var missingModels = (List<string>) null;
                foreach (var bus in this.Buses)
                {
                    foreach (var child in bus.Devices)
                    {
                        if (child.Model == null)
                        {
                            if (missingModels == null)
                            {
                                missingModels = new List<string>();
                            }

                            missingModels.Add(child.GetMissingModelIdentifier());
                        }
                    }
                }

                string displayModelName = null;
                if (value.AddLocalDisplayBehavior == AddLocalDisplayBehaviorSet.Enabled)
                {
                    displayModelName = value.DefaultDisplayDeviceModel;
                }

                // An enabled display with no display model name is rejected here. A name that
                // cannot be found is reported through the missing-models exception instead.
                var isLocalDisplayRequested = value.AddLocalDisplayBehavior == AddLocalDisplayBehaviorSet.Enabled && (displayModelName == null);
                isLocalDisplayRequested.ThrowOnTrue(() => new Exception("The device model indicates that a display should be added, but it does not contain a display model."));

                var displayModel = (DeviceModel) null;
                if (displayModelName != null)
                {
                    // If several models share the display name, the first one is used.
                    displayModel = this.Caf.DeviceModels.Where(dm => dm.ModelName == displayModelName).FirstOrDefault();
                    if (displayModel == null)
                    {
                        if (missingModels == null)
                        {
                            missingModels = new List<string>();
                        }

                        missingModels.Add(displayModelName);
                    }
                }

                if (missingModels != null)
                {
                    throw new MissingDeviceModelsException(missingModels.ToArray());
                }

                var oldDisplayModel = (DeviceModel) null;
                // This must be worked out while this.model still holds the old model. Once the
                // model is replaced further down, the old display model can no longer be found,
                // and the display-removal branch depends on it.
                oldDisplayModel = this.model == null ? null : (this.model.AddLocalDisplayBehavior == AddLocalDisplayBehaviorSet.Enabled ? this.Caf.DeviceModels.Where(m => m.ModelName == this.model.DefaultDisplayDeviceModel).FirstOrDefault() : null);

                var isDisplayModelWithoutDisplayModel = value.AddLocalDisplayBehavior == AddLocalDisplayBehaviorSet.Enabled && displayModel == null;
                isDisplayModelWithoutDisplayModel.ThrowOnTrue(() => new Exception("Unable to locate the display model ({0}) indicated in the device model.".FormatInvariant(displayModelName)));

                var noChildClassOnDisplayModel = value.AddLocalDisplayBehavior == AddLocalDisplayBehaviorSet.Enabled && (!displayModel.ClassWhenChild.HasValue);
                noChildClassOnDisplayModel.ThrowOnTrue(() => new Exception("No child class is specified for the display model."));

                // The new root object is created first and the old one is deleted only after its
                // children have been moved off. Both objects exist together until then.
                var newDevice = this.Caf.Objects.Add(null, value.ClassWhenRoot.Value);
                // Only properties defined on the class shared by the old and new root classes are
                // copied, and only archived or configurable ones. If the classes share no
                // ancestor, nothing is copied and the new device keeps its class defaults.
                var commonAncestor = this.Caf.ClassData.GetCommonAncestor(this.Object.ClassId, value.ClassWhenRoot.Value);
                if (commonAncestor != null)
                {
                    var copiedNameProperties = this.Caf.ClassData.GetProperties(commonAncestor.Value).Where(p => p.Archive == true || p.Configurable == true);
                    foreach (var copiedNameProperty in copiedNameProperties)
                    {
                        switch (copiedNameProperty.Id)
                        {
                            // Model name, identifiers and the GUID value are skipped here. They
                            // describe the device's identity or model and are set from the new
                            // model just below, or by the object store.
                            case AttributeSet.DeviceModelName:
                            case AttributeSet.ObjectIdentifier:
                            case AttributeSet.HexBinary:
                            case AttributeSet.BACnetGlobalObjectIdentifier:
                                break;
                            default:
                                newDevice.Properties[copiedNameProperty.Id.Value].SetElement(this.Object.Properties[copiedNameProperty.Id.Value].GetElement(null) as IValue);
                                break;
                        }
                    }
                }

                newDevice.Properties[AttributeSet.DeviceModelName].AsString().Value = value.ModelName;
                if ((value.Guid != null) && (newDevice.Properties[AttributeSet.HexBinary] != null))
                {
                    newDevice.Properties[AttributeSet.HexBinary].AsHexBinary().Value = new HexBinary(value.Guid);
                }

                // Each tuple holds the bus class id, the instance the bus actually received, and
                // the instance the model asks for. The old buses still exist at this point, so the
                // requested instance may be taken. The model instance is restored only after the
                // old object has been deleted.
                var instanceRemappings = new List<Tuple<ClassSet, int, int>>();
                value.Buses.ForEach(bm =>
                    {
                        var bus = newDevice.Add(bm.Class, bm.Instance);
                        // The BACnet class id is recorded when the class has one, because that id
                        // is what the lookup during remapping uses.
                        instanceRemappings.Add(new Tuple<ClassSet, int, int>(bus.Class.BacNetClassId ?? bm.Class, bus.Instance, bm.Instance));
                        if (bm.Name != null)
                        {
                            bus.Properties[AttributeSet.Name].AsString().Value = bm.Name;
                        }

                        if (bm.Description != null)
                        {
                            bus.Description = bm.Description;
                        }

                        var network = bus.Properties[AttributeSet.ThisNetworkNumber].AsUnsignedShort();
                        if (network != null)
                        {
                            // The network number is truncated to 16 bits, so a network address of
                            // 65536 would be stored as 0.
                            network.Value = (ushort) bm.NetworkAddress.Value;
                        }

                        var communication = bus.Properties[AttributeSet.CommunicationOptions];
                        if (communication != null)
                        {
                            communication.AsEnum().Value = new Enum((ushort) bm.CommunicationOption);
                        }

                        var baud = bus.Properties[AttributeSet.BaudRate];
                        if (baud != null)
                        {
                            baud.AsEnum().Value = new Enum((ushort) bm.BaudRate);
                        }

                        var adapterNumber = bus.Properties[AttributeSet.AdapterNumber];
                        if (adapterNumber != null)
                        {
                            // The adapter number is truncated to a byte, so 256 would be stored as
                            // 0.
                            adapterNumber.AsUnsignedByte().Value = (byte)bm.Number;
                        }
                        if (bm.PhysicalAddressType == PhysicalAddressTypeSet.ASCII)
                        {
                            // Only ASCII physical addresses are parsed. The text must be a decimal
                            // value from 0 to 255, otherwise byte.Parse throws after part of the
                            // new device has already been built.
                            bus.Properties[AttributeSet.MSTPMacAddress].AsUnsignedByte().Value = byte.Parse(bm.PhysicalAddress);
                        }
                    });

                if (value.CanBeParentDevice)
                {
                    // Devices on each old bus are moved to the new bus that the model gives the
                    // same instance number. Old buses with no matching new bus keep their
                    // children, and those children go away when the old object is deleted.
                    this.Object.Children.Where(b => (b.ClassId == ClassSet.Type0BACnetIPDataLink) || (b.ClassId == ClassSet.Type1DataLink)).ForEach(sourceBus =>
                        {
                            var destinationBus = newDevice.Children.Where(destBus => instanceRemappings.Where(m => (m.Item1 == destBus.ClassId) && (m.Item2 == destBus.Instance) && (m.Item3 == sourceBus.Instance)).Any()).FirstOrDefault();
                            if (destinationBus != null)
                            {
                                sourceBus.Children.ForEach(sourceBusChild => sourceBusChild.Parent = destinationBus);
                            }
                        });
                }
                else
                {
                    // A model that cannot be a parent keeps no bus children. IP devices are
                    // deleted together with their hardware points. Points of sensor devices move
                    // to the new root with their default and limit values cleared.
                    this.Buses.SelectMany(b => b.Devices).Where(d => d.Model.PortType == PortTypeSet.IP).ToList().ForEach(d => d.Delete(ChildDevice.DeleteOption.DeleteHardwarePoints, false));
                    this.Buses.SelectMany(b => b.Devices).Where(d => (d.Model != null) && (d.Model.PortType == PortTypeSet.Sensor)).Select(d => d.Object).SelectMany(o => o.Children).ToList().ForEach(o =>
                        {
                            if (o.Properties[AttributeSet.DefaultValue] != null)
                            {
                                o.Properties[AttributeSet.DefaultValue].ClearToDefault();
                            }

                            if (o.Properties[AttributeSet.MaximumValue] != null)
                            {
                                o.Properties[AttributeSet.MaximumValue].ClearToDefault();
                            }

                            if (o.Properties[AttributeSet.MinimumValue] != null)
                            {
                                o.Properties[AttributeSet.MinimumValue].ClearToDefault();
                            }

                            o.Parent = newDevice;
                        });
                }

                // Bus objects are left where they are, so they are deleted together with the old
                // root. All other children move to the new root with their default and limit
                // values cleared.
                this.Object.Children.ToList().ForEach(o =>
                    {
                        if ((o.ClassId != ClassSet.Type0BACnetIPDataLink) && (o.ClassId != ClassSet.Type1DataLink))
                        {
                            if (o.Properties[AttributeSet.DefaultValue] != null)
                            {
                                o.Properties[AttributeSet.DefaultValue].ClearToDefault();
                            }

                            if (o.Properties[AttributeSet.MaximumValue] != null)
                            {
                                o.Properties[AttributeSet.MaximumValue].ClearToDefault();
                            }

                            if (o.Properties[AttributeSet.MinimumValue] != null)
                            {
                                o.Properties[AttributeSet.MinimumValue].ClearToDefault();
                            }

                            o.Parent = newDevice;
                        }
                    });

                // The instance is read before the delete so the new device takes over the old
                // device's instance number.
                var instance = this.Object.Instance;
                this.Object.Delete(false);
                newDevice.Instance = instance;

                // With the old buses gone, each new bus gets back the instance number the model
                // defines. That keeps Buses, which looks buses up by model instance, working.
                instanceRemappings.ForEach(tuple =>
                    {
                        var boid = new BACoid(tuple.Item1, tuple.Item2);
                        this.Caf.Objects[boid].Instance = tuple.Item3;
                    });

                // The property is reassigned only after remapping. Objects held elsewhere still
                // point at the deleted object.
                this.Object = newDevice;

                var oldModel = this.model;
                // The model is stored before the display handling below, because Buses lists buses
                // from the model.
                this.model = value;
                // A display is added only when the new model enables one and the old one did not.
                // Setting the same display-enabled model again adds nothing.
                if ((this.model.AddLocalDisplayBehavior == AddLocalDisplayBehaviorSet.Enabled) && ((oldModel == null) || (oldModel.AddLocalDisplayBehavior != AddLocalDisplayBehaviorSet.Enabled)))
                {
                    var displayModelClass = displayModel.ClassWhenChild.Value;
                    // First throws if the model defines no input bus.
                    var bus = this.Buses.Where(b => b.Type == MstpDataLinkBusTypeSet.Input).First();
                    if (bus.Devices.Where(child => child.Object.ClassId == displayModelClass).None())
                    {
                        // The display is created at instance 1 on the input bus, and only when no
                        // child of the display class is there already.
                        var dm = bus.Object.Add(displayModelClass, 1);
                        dm.Properties[AttributeSet.Name].AsString().Value = "Local Display";
                        dm.Description = "Local Controller Display";
                        // The display's MAC address comes from the first bus of the display model
                        // and must parse as a byte.
                        dm.Properties[AttributeSet.MSTPMacAddress].AsUnsignedByte().Value = byte.Parse(displayModel.Buses.First().PhysicalAddress);
                        dm.Properties[AttributeSet.ModelName].AsString().Value = displayModel.ModelName;
                        if (displayModel.Guid != null)
                        {
                            dm.Properties[AttributeSet.HexBinary].AsHexBinary().Value = new HexBinary(displayModel.Guid);
                        }
                    }
                }
                else if ((value.AddLocalDisplayBehavior != AddLocalDisplayBehaviorSet.Enabled) && (oldDisplayModel != null))
                {
                    var bus = this.Buses.Where(b => b.Type == MstpDataLinkBusTypeSet.Input).FirstOrDefault();
                    if (bus != null)
                    {
                        var displayChild = bus.Devices.Where(d => d.Object.ClassId == oldDisplayModel.ClassWhenChild).FirstOrDefault();
                        displayChild?.Delete(ChildDevice.DeleteOption.MoveHardwarePointsToRootDeviceAndFailIfNotPossible, false);
                    }
                }
                else if ((displayModel != null) && (oldDisplayModel == null))
                {
                    var bus = this.Buses.Where(b => b.Type == MstpDataLinkBusTypeSet.Input).First();
                    if (bus.Devices.Where(d => d.Object.ClassId == ClassSet.DisplayDevice).None())
                    {
                        var display = bus.AddChildDevice(displayModel);
                        var displayObject = display.Object;
                        displayObject.Properties[AttributeSet.Name].AsString().Value = "Local Display";
                        displayObject.Description = "Local Controller Display";
                        displayObject.Properties[AttributeSet.MSTPMacAddress].AsUnsignedByte().Value = byte.Parse(displayModel.Buses.First().PhysicalAddress);
                    }
                }
            }
        }

        /// <summary>
        ///     Gets a list of buses defined by this device.
        /// </summary>
        /// <value>
        ///     A
        ///     list of buses
        ///     defined by this device.
        /// </value>
        /// <remarks>
        ///     If the Model property has been assigned,
        ///     this method will output the buses specified in the underlying
        ///     model.
        ///     <para />
        ///     If the Model property has not been assigned, this method
        ///     will output the child buses of the underlying Object.
        /// </remarks>
        public IEnumerable<Bus> Buses
        {
            get
            {
                // With a model assigned, buses come from the model definitions and are looked up
                // by class and instance, so they must exist with the model's instance numbers.
                if (this.Model != null)
                {
                    foreach (var bus in this.Model.Buses)
                    {
                        var ci = this.Caf.ClassData.GetClass(bus.Class);
                        var boi = new BACoid(ci.BacNetClassId ?? bus.Class, bus.Instance);
                        yield return new Bus(this.Caf, this, this.Caf.Objects[boi], bus);
                    }
                }
                else
                {
                    foreach (var bus in this.Object.Children)
                    {
                        // Without a model, only children of the two data-link classes count as
                        // buses.
                        if ((bus.ClassId == ClassSet.Type0BACnetIPDataLink) || (bus.ClassId == ClassSet.Type1DataLink))
                        {
                            yield return new Bus(this.Caf, this, bus, null);
                        }
                    }
                }
            }
        }

        /// <summary>
        ///   Gets the sensor/actuator bus.
        /// </summary>
        /// <value>
        ///   The sensor/actuator bus.
        /// </value>
        public Bus SensorActuatorBus
        {
            // Returns null when no input bus exists.
            get { return this.Buses.Where(bus => bus.Type == MstpDataLinkBusTypeSet.Input).FirstOrDefault(); }
        }

        /// <summary>
        ///     Gets or sets the name of this device.
        /// </summary>
        /// <value>
        ///     The name of this device.
        /// </value>
        public string Name
        {
            get { return this.Object.Properties[AttributeSet.Name].AsString().Value; }
            set { this.Object.Properties[AttributeSet.Name].AsString().Value = value; }
        }

        /// <summary>
        ///     Gets a list of hardware points defined by this device.
        /// </summary>
        /// <value>
        ///     An enumerable list of the hardware
        ///     points defined by this device.
        /// </value>
        public override IEnumerable<HardwarePoint> Points
        {
            get
            {
                foreach (var o in this.Object.Children)
                {
                    // Children whose class has no BACnet class id are never listed as points.
                    if (o.Class.BacNetClassId.HasValue &&
                        HardwarePoint.BacNetClasses.Contains(o.Class.BacNetClassId.Value))
                    {
                        yield return new HardwarePoint(o);
                    }
                }
            }
        }

        /// <summary>
        ///     Gets a list of hardware ports defined by this device.
        /// </summary>
        /// <value>
        ///     An enumerable list of the hardware
        ///     ports defined by this device.
        /// </value>
        /// <remarks>
        ///     This method yields the valid ports as
        ///     indicated by this device's model.  If the device's model has
        ///     not been set it returns an empty list.
        /// </remarks>
        public override IEnumerable<HardwarePort> Ports
        {
            get
            {
                // With no model there are no ports, even if the object has point children.
                if (this.Model == null)
                {
                    yield break;
                }

                foreach (var iopm in this.Model.IOPorts)
                {
                    yield return new HardwarePort(this, iopm);
                }
            }
        }

        private Caf Caf { get; set; }

        internal RootDevice(Caf caf, Object deviceObject, DeviceModel model)
        {
            this.Caf = caf;
            this.Object = deviceObject;
            this.model = model;
        }
    }
}
