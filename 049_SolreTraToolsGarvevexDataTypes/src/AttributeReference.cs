/*
 * Pairs an ObjectReference with an attribute number. The BACoid, address and reference getters all
 * read through to the held object reference, and equality compares the attribute number and then
 * the object references through their own Equals.
 */
namespace SolreTra.Tools.Garvevex.DataTypes
{
    /// <summary>
    /// A reference to one attribute of an object.
    /// </summary>
    public class AttributeReference : IEquatableDataTypeValue<AttributeReference>
    {
        /// <summary>
        /// Wraps the raw number in an AttributeId. The object reference is kept as given.
        /// </summary>
        public AttributeReference(ObjectReference objectReference, uint attributeId)
        {
            ObjectReference = objectReference;
            AttributeId = new AttributeId(attributeId);
        }

        /// <summary>
        /// Builds the object reference from its parts and keeps the attribute id as given.
        /// </summary>
        public AttributeReference(BACoid deviceBACoid, BACoid objectBACoid, OctetString deviceAddress, OctetString networkAddress, string fullyQualifiedReference, AttributeId attributeId)
        {
            ObjectReference = new ObjectReference(deviceBACoid, objectBACoid, deviceAddress, networkAddress, fullyQualifiedReference);
            AttributeId = attributeId;
        }

        /// <summary>
        /// Gets the reference to the object that holds the attribute.
        /// </summary>
        public ObjectReference ObjectReference { get; }

        public AttributeId AttributeId { get; }

        public BACoid DeviceBACoid => ObjectReference.DeviceBACoid;

        public BACoid ObjectBACoid => ObjectReference.ObjectBACoid;

        public OctetString DeviceAddress => ObjectReference.DeviceAddress;

        public OctetString NetworkAddress => ObjectReference.NetworkAddress;

        public String FullyQualifiedReference => ObjectReference.FullyQualifiedReference;

        public DataType Type => DataType.AttributeReference;

        /// <summary>
        /// Example: attribute 5 gives the object reference's text followed by " [5]".
        /// </summary>
        public override string ToString() => ObjectReference + " [" + AttributeId + "]";

        public override bool Equals(object obj) => obj is AttributeReference other && Equals(other);

        /// <summary>
        /// The static Equals used for the references also treats two null object references as
        /// equal.
        /// </summary>
        public bool Equals(AttributeReference other) => !(other is null) && AttributeId.Value == other.AttributeId.Value && Equals(ObjectReference, other.ObjectReference);

        /// <summary>
        /// Equal references give equal object hashes and attribute numbers, so equal values hash
        /// alike.
        /// </summary>
        public override int GetHashCode() => (ObjectReference.GetHashCode() * -1521134295) + AttributeId.Value.GetHashCode();

        public void Accept(IDataTypeVisitor visitor) => visitor.Visit(this);
    }
}
