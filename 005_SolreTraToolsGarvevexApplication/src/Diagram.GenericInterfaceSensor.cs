using System;
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces;
using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects;
using SolreTra.Tools.Garvevex.Objects.PropertyHandlers;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Useful.Extensions.Exceptions;
using Enum = SolreTra.Tools.Garvevex.Objects.Enum;
using Bits = SolreTra.Tools.Garvevex.Objects.Bits;

using SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements;

namespace SolreTra.Tools.Garvevex.Applications.Controllers
{
    public partial class Diagram
    {
        /// <summary>
        /// Provides a collection for blocks contained in a diagram.
        /// </summary>
        public partial class BlockList : IEnumerable<Block>
        {
            /// <summary>
            /// Adds a sensor primitive block to the diagram and configures it for the given data source.
            /// Note that this should be used only on control sequences.
            /// </summary>
            /// <param name="name">The name of the block to add.</param>
            /// <param name="childDevice">The child device that the block will reference.</param>
            /// <param name="point">The generic interface point to add to the device and block.</param>
            public SensorPrimitiveBlock AddSensor(string name, ChildDevice childDevice, GenericInputPointModel point)
            {
                // Ensure that the diagram and requested data source are of the appropriate type.
                (Diagram.Object.ClassId == ClassSet.CONTROL_SEQUENCE).ThrowOnFalse(() => new Exception("Sensors can only be added to a control sequence."));

                // Validate the child device.
                childDevice.ThrowOnNullArgument(nameof(childDevice));
                // The point is checked before the device type so a null point fails with an
                // argument error.
                point.ThrowOnNullArgument(nameof(point));

                (childDevice.IsGenericInterface).ThrowOnFalse(() =>
                    new Exception("Generic interface points can only be added to generic interface devices."));

                // Establish the object name that we will be using when we create the objects.
                var objectName = name ?? point.DefaultPointName;

                // Get the generic interface model for the child device itself.
                (childDevice.GenericInterface).ThrowOnNull(() =>
                    new Exception("Could not find a matching generic interface model for the given child device."));

                // Local function for logic that may be useful in both the block and the device construction.
                ClassSet GetSensorPortClass(PortDataTypeSet dataType)
                {
                    // Analog and multistate points share the analog sensor port, so a multistate
                    // value reaches the block through an analog port.
                    switch (dataType)
                    {
                        case PortDataTypeSet.Binary:
                            return ClassSet.BINARY_BLOCK_SENSOR_PORT;

                        case PortDataTypeSet.Analog:
                        case PortDataTypeSet.Multistate:
                            return ClassSet.ANALOG_BLOCK_SENSOR_PORT;

                        default:
                            throw new Exception("Unexpected port data type.");
                    }
                }

                // Unlike the port class, the hardware point class has a separate multistate kind;
                // any other data type throws before objects are created.
                ClassSet GetHardwarePointClass(PortDataTypeSet dataType)
                {
                    switch (dataType)
                    {
                        case PortDataTypeSet.Binary:
                            return ClassSet.BINARY_HARDWARE_POINT;

                        case PortDataTypeSet.Analog:
                            return ClassSet.ANALOG_HARDWARE_POINT;

                        case PortDataTypeSet.Multistate:
                            return ClassSet.MULTISTATE_HARDWARE_POINT;

                        default:
                            throw new Exception("Unexpected port data type.");
                    }
                }

                // Add a new block for the point and set up the block properties.
                var block = Add(ClassSet.ANALOG_CONNECTION_BLOCK, FolderNameSet.Sensors).AsSensorPrimitive();

                // Tagging the block with the generic interface group sets it apart from other
                // connection blocks.
                var groupSet = (GenericListPropertyHandler)block.Object.Properties[AttributeSet.ConnectionBlockGroupSet].AsArray();
                groupSet.Items.Add((ushort)ConnectionBlockGroup.GenericInterfaceGroup);

                // Add  the input port for sensing data to the block.
                var sensorPort = block.AddPort(GetSensorPortClass(point.DataType), AttributeSet.SensorPortValue, true);

                // Add the output port for sending forced values.
                var overridePort = block.AddPort(ClassSet.BINARY_BLOCK_SENSOR_PORT, AttributeSet.Forced, true);
                
                // The forced port needs its associated attribute objects given defaults before it
                // can be used.
                overridePort.Object.SetDefaultsForAttributeAssociatedObjects();

                // Get a new instance number for the point/block.
                var instance = Diagram.Object.Objects.GetNextCommonInstance(ClassSet.ANALOG_CONNECTION_BLOCK, GetHardwarePointClass(point.DataType));
                // The same instance number is used for the block and the hardware point, taken as
                // the next one free across both classes so neither collides with an existing
                // object.
                block.Instance = instance;

                // Create the new point in the device itself.
                var pointObject = childDevice.Object.Add(GetHardwarePointClass(point.DataType), instance);

                // Create a primitive block source.
                var sources = (GenericListPropertyHandler)block.Object.Properties[AttributeSet.Sources].AsArray();
                sources.Items.Add();
                // The block reads the point's reliable operating value, so the point must already
                // exist in the device before this reference can be built; it fills the single
                // source entry added just above.
                sources.Items[0].AsAttributeReference().Value = new AttributeReference(pointObject.Reference, AttributeSet.ReliableOperatingValue);

                // Set the descriptors.
                var systemOfUnits = (MeasurementSystem)pointObject.Objects.Caf.ControlSequences.First().SystemOfUnits;
                pointObject.Properties[AttributeSet.Description].AsString().Value = objectName;
                block.Object.Properties[AttributeSet.Description].AsString().Value = objectName;

                // Add a new device reference to the device network.
                var index = childDevice.Object.Properties[AttributeSet.DeviceNetwork].AsArray().Items.Count;
                // The new entry is appended, so its position equals the item count read just
                // before the add; reading the count after adding would point past the new entry.
                childDevice.Object.Properties[AttributeSet.DeviceNetwork].AsArray().Items.Add();
                var dataSource = childDevice.Object.Properties[AttributeSet.DeviceNetwork].AsArray().Items[index].AsStruct();

                dataSource.Items[StructElementSet.DataSourceConfigDevice].First().AsBACoid().Value = pointObject.ObjectIdentifier;

                var point_ = dataSource.Items[StructElementSet.DataSourceConfigPoint].First().AsStruct();
                point_.Items[StructElementSet.AnalogInputConfigPointId].First().AsBACoid().Value = new BACoid((int)point.Class, (int)point.Instance);
                point_.Items[StructElementSet.AnalogInputConfigPointProperty].First().AsEnum().Value = new Enum((ushort)point.Property.Value);
                // The index is set to ushort.MaxValue rather than a position, so no single array
                // element of the target property is selected.
                point_.Items[StructElementSet.AnalogInputConfigPointIndex].First().AsUnsignedShort().Value = ushort.MaxValue;
                // The data id always names the MAIN class with the default instance, whatever
                // point is configured.
                point_.Items[StructElementSet.AnalogInputConfigPointDataId].First().AsBACoid().Value = new BACoid(ClassSet.MAIN, BACoid.Default.Instance);
                dataSource.Items[StructElementSet.AnalogInputConfigPointPropertyDataType].First().AsEnum().Value = new Enum((ushort)point.TargetAttributeDataType);

                dataSource.Items[StructElementSet.DataSourceConfigInformationUpdatingInterval].First().AsUnsignedShort().Value = point.UpdateRate;
                dataSource.Items[StructElementSet.DataSourceConfigInformationOwnershipType].First().AsEnum().Value = new Enum((ushort)point.OwnershipType);

                // The option bit string is 32 bits: 30 cleared bits, then bit 30 is the
                // reinforce-writes flag and bit 31 is set only when the write strategy is
                // OutOfService.
                dataSource.Items[StructElementSet.DataSourceOption].First().AsBits().Value = new Bits(Enumerable.Repeat(false, 30).Append(new[] { point.ReinforceWrites, point.WriteStrategy == AttributeWriteStrategy.OutOfService }));
                dataSource.Items[StructElementSet.DataSourceConfigPointId].First().AsString().Value = point.Id;
                dataSource.Items[StructElementSet.DataSourceConfigPointDescription].First().AsString().Value = "";

                // The sensor port and block are passed so the hardware point can be tied to what
                // this block just set up.
                ConfigureHardwarePointForGenericInterface(pointObject, point, systemOfUnits, sensorPort.Object, block);
                foreach (var attribute in point.Attributes)
                {
                    // Each extra attribute gets its own object, typed by that attribute's data
                    // type rather than the point's.
                    AddExtensionAttributeObject(pointObject, GetHardwarePointClass(attribute.DataType), attribute, point, objectName, childDevice, systemOfUnits);
                }

                // Runs last, after the source and the hardware point are fully configured.
                block.UpdateSourceMaxValues();

                return block;
            }
        }
    }
}
