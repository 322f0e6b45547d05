/*
 * Exposes a controller object's device-information struct property and its MAC address property as
 * typed values that can be read and written. Each accessor starts from the struct handler taken
 * once in the constructor. It looks up one element key in Items, takes the first entry and
 * converts it to the expected kind: enum, string, unsigned short or object identifier. The
 * reset-check values sit one level deeper, inside a nested data-validation struct. Assigning
 * InterfaceModel checks a model and copies it into the object name and device-information fields
 * in one pass, then keeps it for ToString.
 */
using SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects;
using SolreTra.Tools.Garvevex.Objects.PropertyHandlers;
using SolreTra.Tools.Useful.Extensions;
using SolreTra.Tools.Useful.Extensions.Exceptions;
using System;
using System.Linq;

namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces
{
    /// <summary>
    /// A generic interface.
    /// </summary>
    public class GenericInterface
    {
        /// <summary>
        /// Interface model.
        /// </summary>
        private GenericInterfaceModel model;
        /// <summary>
        /// Object with the generic interface.
        /// </summary>
        private Controllers.Object Object { get; }
        /// <summary>
        /// Device information as used by the handler.
        /// </summary>
        private Garvevex.Objects.PropertyHandlers.StructPropertyHandler DeviceInfoHandler { get; }

        /// <summary>
        /// Gets or sets the communication protocol.
        /// </summary>
        public BasInterfaceTypeSet CommunicationProtocol
        {
            get
            {
                // Takes the first entry under the protocol key; LINQ First throws if that entry
                // list is empty. The stored enum's Member is cast to BasInterfaceTypeSet without a
                // range check.
                return (BasInterfaceTypeSet)this.DeviceInfoHandler.AsStruct().Items[StructElementSet.DeviceInfo_Communication_Protocol].First().AsEnum().Value.Member;
            }
            set
            {
                // Replaces the element's value with a new Enum built from the member narrowed to
                // ushort, rather than editing the old Enum in place.
                this.DeviceInfoHandler.AsStruct().Items[StructElementSet.DeviceInfo_Communication_Protocol].First().AsEnum().Value = new Garvevex.Objects.Enum((ushort)value);
            }
        }
        /// <summary>
        /// Gets or sets the MAC address of the interface.
        /// </summary>
        public byte MacAddress
        {
            get
            {
                // The MAC address is on the object's own property list, not in the
                // device-information struct, so it is read as one unsigned byte from
                // Object.Properties.
                return this.Object.Properties[AttributeSet.MacAddress].AsUnsignedByte().Value;
            }
            set
            {
                // Only byte values 0–255 can be stored here, because the property is an unsigned
                // byte.
                this.Object.Properties[AttributeSet.MacAddress].AsUnsignedByte().Value = value;
            }
        }
        /// <summary>
        /// Gets or sets the target bus.
        /// </summary>
        public PeerReferenceTypeSet TargetBus
        {
            get
            {
                // Uses the same lookup as the protocol, under the target-bus key inside the
                // communication group.
                return (PeerReferenceTypeSet)this.DeviceInfoHandler.AsStruct().Items[StructElementSet.DeviceInfo_Communication_TargetBus].First().AsEnum().Value.Member;
            }
            set
            {
                this.DeviceInfoHandler.AsStruct().Items[StructElementSet.DeviceInfo_Communication_TargetBus].First().AsEnum().Value = new Garvevex.Objects.Enum((ushort)value);
            }
        }
        /// <summary>
        /// Gets or sets the remote device model name.
        /// </summary>
        public string ModelName
        {
            get
            {
                // The model name is a string element of the complex rule inside the
                // controller-type recognition element list.
                return this.DeviceInfoHandler.AsStruct().Items[StructElementSet.DeviceInfo_ControllerTypeRecognition_ElementList_ComplexRuleType_ModelName].First().AsString().Value;
            }
            set
            {
                this.DeviceInfoHandler.AsStruct().Items[StructElementSet.DeviceInfo_ControllerTypeRecognition_ElementList_ComplexRuleType_ModelName].First().AsString().Value = value;
            }
        }
        /// <summary>
        /// Gets or sets the model name matching rule for the interface.
        /// </summary>
        public ModelNameMatchingRule ModelNameMatchingRule
        {
            get
            {
                // Reads the matching rule as an enum and casts its Member to
                // ModelNameMatchingRule.
                return (ModelNameMatchingRule)this.DeviceInfoHandler.AsStruct().Items[StructElementSet.DeviceInfo_ControllerTypeRecognition_ElementList_ComplexRuleType_ModelNameMatchingRule].First().AsEnum().Value.Member;
            }
            set
            {
                this.DeviceInfoHandler.AsStruct().Items[StructElementSet.DeviceInfo_ControllerTypeRecognition_ElementList_ComplexRuleType_ModelNameMatchingRule].First().AsEnum().Value = new Garvevex.Objects.Enum((ushort)value);
            }
        }
        /// <summary>
        /// Gets or sets the firmware revision lower bound for the interface.
        /// </summary>
        public string FirmwareRevisionMatchLowerBound
        {
            get
            {
                // The lower firmware bound is kept as a string, not a number, so any ordering
                // between bounds comes from the paired match rule.
                return this.DeviceInfoHandler.AsStruct().Items[StructElementSet.DeviceInfo_ControllerTypeRecognition_ElementList_ComplexRuleType_FirmwareRevisionMatchLowerBound].First().AsString().Value;
            }
            set
            {
                this.DeviceInfoHandler.AsStruct().Items[StructElementSet.DeviceInfo_ControllerTypeRecognition_ElementList_ComplexRuleType_FirmwareRevisionMatchLowerBound].First().AsString().Value = value;
            }
        }
        /// <summary>
        /// Gets or sets the firmware revision upper bound for the interface.
        /// </summary>
        public string FirmwareRevisionMatchUpperBound
        {
            get
            {
                return this.DeviceInfoHandler.AsStruct().Items[StructElementSet.DeviceInfo_ControllerTypeRecognition_ElementList_ComplexRuleType_FirmwareRevisionMatchUpperBound].First().AsString().Value;
            }
            set
            {
                this.DeviceInfoHandler.AsStruct().Items[StructElementSet.DeviceInfo_ControllerTypeRecognition_ElementList_ComplexRuleType_FirmwareRevisionMatchUpperBound].First().AsString().Value = value;
            }
        }
        /// <summary>
        /// Gets or sets the firmware revision match rule lower bound for the interface.
        /// </summary>
        public FirmwareRevisionMatchRule FirmwareRevisionMatchRuleLowerBound
        {
            get
            {
                // Reads the rule that goes with the lower firmware bound string.
                return (FirmwareRevisionMatchRule)this.DeviceInfoHandler.AsStruct().Items[StructElementSet.DeviceInfo_ControllerTypeRecognition_ElementList_ComplexRuleType_FirmwareRevisionMatchRuleLowerBound].First().AsEnum().Value.Member;
            }
            set
            {
                this.DeviceInfoHandler.AsStruct().Items[StructElementSet.DeviceInfo_ControllerTypeRecognition_ElementList_ComplexRuleType_FirmwareRevisionMatchRuleLowerBound].First().AsEnum().Value = new Garvevex.Objects.Enum((ushort)value);
            }
        }
        /// <summary>
        /// Gets or sets the firmware revision match rule upper bound for the interface.
        /// </summary>
        public FirmwareRevisionMatchRule FirmwareRevisionMatchRuleUpperBound
        {
            get
            {
                // Reads the upper-bound rule under the key named ...RuleUppderBound, the
                // counterpart of the lower-bound rule key.
                return (FirmwareRevisionMatchRule)this.DeviceInfoHandler.AsStruct().Items[StructElementSet.DeviceInfo_ControllerTypeRecognition_ElementList_ComplexRuleType_FirmwareRevisionMatchRuleUppderBound].First().AsEnum().Value.Member;
            }
            set
            {
                this.DeviceInfoHandler.AsStruct().Items[StructElementSet.DeviceInfo_ControllerTypeRecognition_ElementList_ComplexRuleType_FirmwareRevisionMatchRuleUppderBound].First().AsEnum().Value = new Garvevex.Objects.Enum((ushort)value);
            }
        }

        /// <summary>
        /// Gets or sets the vendor ID of the device for the interface.
        /// </summary>
        public ushort VendorId
        {
            get
            {
                // The vendor ID is a 16-bit element of the communication group, so values are
                // limited to 0–65535.
                return this.DeviceInfoHandler.AsStruct().Items[StructElementSet.DeviceInfo_Communication_UserVendorIdentifier].First().AsUnsignedShort().Value;
            }
            set
            {
                this.DeviceInfoHandler.AsStruct().Items[StructElementSet.DeviceInfo_Communication_UserVendorIdentifier].First().AsUnsignedShort().Value = value;
            }
        }
        /// <summary>
        /// Gets or sets the object ID of the interface being used as the reset check.
        /// </summary>
        public BACoid ResetCheckObjectId
        {
            get
            {
                // Two lookups are needed: the first gets the data-validation struct, and the
                // second gets the reset-check object element inside it. Each lookup takes its
                // first entry.
                return this.DeviceInfoHandler.AsStruct().Items[StructElementSet.DeviceInfo_DataValidation].First().AsStruct().Items[StructElementSet.DeviceInfo_DataValidation_ResetCheck_Object].First().AsBACoid().Value;
            }
            set
            {
                // Writes into the nested struct reached through the same two lookups, so the
                // shared handler sees the change.
                this.DeviceInfoHandler.AsStruct().Items[StructElementSet.DeviceInfo_DataValidation].First().AsStruct().Items[StructElementSet.DeviceInfo_DataValidation_ResetCheck_Object].First().AsBACoid().Value = value;
            }
        }
        /// <summary>
        /// Gets or sets the attribute of the interface being used as the reset check.
        /// </summary>
        public AttributeSet ResetCheckAttribute
        {
            get
            {
                // The attribute is stored as an enum whose Member is cast back to AttributeSet.
                return (AttributeSet)this.DeviceInfoHandler.AsStruct().Items[StructElementSet.DeviceInfo_DataValidation].First().AsStruct().Items[StructElementSet.DeviceInfo_DataValidation_ResetCheck_Attribute].First().AsEnum().Value.Member;
            }
            set
            {
                this.DeviceInfoHandler.AsStruct().Items[StructElementSet.DeviceInfo_DataValidation].First().AsStruct().Items[StructElementSet.DeviceInfo_DataValidation_ResetCheck_Attribute].First().AsEnum().Value = new Garvevex.Objects.Enum((ushort)value);
            }
        }
        /// <summary>
        /// Gets or sets the index of the interface being used as the reset check.
        /// </summary>
        private ushort ResetCheckArrayIndex
        {
            // Private, because its only writer is the InterfaceModel setter, which always stores
            // the same fixed value.
            get
            {
                return this.DeviceInfoHandler.AsStruct().Items[StructElementSet.DeviceInfo_DataValidation].First().AsStruct().Items[StructElementSet.DeviceInfo_DataValidation_ResetCheck_Index].First().AsUnsignedShort().Value;
            }
            set
            {
                this.DeviceInfoHandler.AsStruct().Items[StructElementSet.DeviceInfo_DataValidation].First().AsStruct().Items[StructElementSet.DeviceInfo_DataValidation_ResetCheck_Index].First().AsUnsignedShort().Value = value;
            }
        }
        /// <summary>
        /// Gets or sets the device ID of the interface being used as the reset check.
        /// </summary>
        private BACoid ResetCheckDeviceId
        {
            get
            {
                // Private, because the InterfaceModel setter fills it with a fixed device
                // identifier instead of a value from the model.
                return this.DeviceInfoHandler.AsStruct().Items[StructElementSet.DeviceInfo_DataValidation].First().AsStruct().Items[StructElementSet.DeviceInfo_DataValidation_ResetCheck_DeviceObject].First().AsBACoid().Value;
            }
            set
            {
                this.DeviceInfoHandler.AsStruct().Items[StructElementSet.DeviceInfo_DataValidation].First().AsStruct().Items[StructElementSet.DeviceInfo_DataValidation_ResetCheck_DeviceObject].First().AsBACoid().Value = value;
            }
        }
        /// <summary>
        /// Gets or sets the remote device interface name.
        /// </summary>
        public string InterfaceName
        {
            get
            {
                // The interface name comes from the driver-name element of the identification
                // group, which is separate from the object's ObjectName property.
                return this.DeviceInfoHandler.AsStruct().Items[StructElementSet.DeviceInfo_Identification_DriverName].First().AsString().Value;
            }
            set
            {
                this.DeviceInfoHandler.AsStruct().Items[StructElementSet.DeviceInfo_Identification_DriverName].First().AsString().Value = value;
            }
        }
        /// <summary>
        /// Gets or sets the remote device interface revision.
        /// </summary>
        public ushort InterfaceRevision
        {
            get
            {
                // The revision is stored as an unsigned short driver-revision element.
                return this.DeviceInfoHandler.AsStruct().Items[StructElementSet.DeviceInfo_Identification_DriverRevision].First().AsUnsignedShort().Value;
            }
            set
            {
                this.DeviceInfoHandler.AsStruct().Items[StructElementSet.DeviceInfo_Identification_DriverRevision].First().AsUnsignedShort().Value = value;
            }
        }
        /// <summary>
        /// Gets or sets the remote device interface prefix.
        /// </summary>
        public string DevicePrefix
        {
            get
            {
                // The prefix is the driver device-prefix string in the identification group.
                return this.DeviceInfoHandler.AsStruct().Items[StructElementSet.DeviceInfo_Identification_DriverDevicePrefix].First().AsString().Value;
            }
            set
            {
                this.DeviceInfoHandler.AsStruct().Items[StructElementSet.DeviceInfo_Identification_DriverDevicePrefix].First().AsString().Value = value;
            }
        }
        /// <summary>
        /// Gets or sets the interface model.
        /// </summary>
        public GenericInterfaceModel InterfaceModel
        {
            get
            {
                // Returns the model last assigned here or passed to the constructor. This can be
                // null if the constructor received null.
                return this.model;
            }
            // Both checks run before any write, so a model that is rejected leaves the fields
            // unchanged. If a lookup fails partway through the writes, the earlier fields keep
            // their new values and the stored model stays the old one.
            set
            {
                (value.SchemaMajorVersion != 1).ThrowOnTrue(() => new Exception($"Unsupported model schema version: {value.SchemaMajorVersion}.{value.SchemaMinorVersion}"));

                (value?.Element?.Device?.Communication?.SensorActuatorBus?.BACnetMstp).ThrowOnNull(() => new Exception("Only generic interfaces with an MSTP-based sensor actuator bus defined are supported."));

                // Sets the object's own name to the interface name so that it agrees with the
                // driver name written next.
                this.Object.Properties[AttributeSet.ObjectName].AsString().Value = value.InterfaceName;

                this.InterfaceName = value.InterfaceName;
                this.InterfaceRevision = value.InterfaceRevision;
                // The protocol does not come from the model: every accepted model gets
                // BASIC_SERIAL_V3_DEF.
                this.CommunicationProtocol = BasInterfaceTypeSet.BASIC_SERIAL_V3_DEF;
                this.DevicePrefix = value.DevicePrefix;
                // Each firmware bound string is written next to its rule so that the two stay
                // paired.
                this.FirmwareRevisionMatchLowerBound = value.FirmwareRevisionLowerBound;
                this.FirmwareRevisionMatchRuleLowerBound = value.FirmwareRevisionLowerBoundRule;
                this.FirmwareRevisionMatchUpperBound = value.FirmwareRevisionUpperBound;
                this.FirmwareRevisionMatchRuleUpperBound = value.FirmwareRevisionUpperBoundRule;
                this.ModelName = value.ModelName;
                // The model's ModelNameRule becomes the recognition rule for the model name
                // written just above.
                this.ModelNameMatchingRule = value.ModelNameRule;
                this.VendorId = value.VendorId;
                // The target bus is always set to LOCAL, whatever the model says.
                this.TargetBus = PeerReferenceTypeSet.LOCAL;
                // The reset-check index is always UInt16.MaxValue, which is 65535.
                this.ResetCheckArrayIndex = UInt16.MaxValue;
                // The device identifier pairs ClassSet.DEVICE with the default instance, so it
                // does not depend on the model.
                this.ResetCheckDeviceId = new BACoid(ClassSet.DEVICE, Garvevex.Objects.BACoid.Default.Instance);
                // The model's property value is narrowed to UInt16 and then cast to AttributeSet.
                // For example, a value of 12 becomes the AttributeSet member whose value is 12.
                this.ResetCheckAttribute = (AttributeSet)(UInt16)value.HostedResetCheckAttributeProperty;
                // The class is cast to Int32 and paired with the model's instance number to form
                // the reset-check object identifier.
                this.ResetCheckObjectId = new BACoid((Int32)value.HostedResetCheckAttributeClass, value.HostedResetCheckAttributeBACnetInstance);
                // The model is stored last, so InterfaceModel only ever holds a model whose fields
                // were all written.
                this.model = value;
            }
        }

        /// <summary>
        /// Construct the object
        /// </summary>
        internal GenericInterface(Controllers.Object obj, GenericInterfaceModel interfaceModel)
        {
            (interfaceModel != null && interfaceModel.SchemaMajorVersion != 1).ThrowOnTrue(() => new Exception($"Unsupported model schema version: {interfaceModel.SchemaMajorVersion}.{interfaceModel.SchemaMinorVersion}"));

            // Keeps the wrapped object, whose Properties give both the MAC address and the
            // device-information struct.
            this.Object = obj;
            // The handler is fetched once and shared by every accessor, so the object must already
            // have a DeviceInfo property that can be read as a struct.
            this.DeviceInfoHandler = obj.Properties[AttributeSet.DeviceInfo].AsStruct();
            // Unlike the setter, this writes no fields and skips the MSTP check. A null model is
            // accepted and stored.
            this.model = interfaceModel;
        }

        /// <summary>
        /// Convert to a human-readable string.
        /// </summary>
        /// <returns>String</returns>
        public override string ToString()
        {
            // Prints "(none)" before the colon when no model is held, for example "(none): "
            // followed by the object's text.
            return $"{this.InterfaceModel?.ToString() ?? "(none)"}: {this.Object}";
        }
    }
}
