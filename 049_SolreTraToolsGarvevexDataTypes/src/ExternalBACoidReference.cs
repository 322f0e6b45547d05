namespace SolreTra.Tools.Garvevex.DataTypes
{
    /// <summary>
    /// A reference to an object by its BACoid on the device with the given BACoid.
    /// </summary>
    public class ExternalBACoidReference : IObjectReference
    {
        public ExternalBACoidReference(BACoid deviceBACoid, BACoid objectBACoid)
        {
            DeviceBACoid = deviceBACoid;
            ObjectBACoid = objectBACoid;
        }

        public BACoid DeviceBACoid { get; }

        public BACoid ObjectBACoid { get; }

        public ObjectReferenceFormat Format => ObjectReferenceFormat.ExternalBACoid;

        public DataType Type => DataType.ObjectReference;

        public override string ToString() => ObjectBACoid + " on " + DeviceBACoid;

        public override bool Equals(object obj) => obj is ExternalBACoidReference other && Equals(DeviceBACoid, other.DeviceBACoid) && Equals(ObjectBACoid, other.ObjectBACoid);

        public override int GetHashCode() => ((DeviceBACoid?.GetHashCode() ?? 0) * -1521134295) + (ObjectBACoid?.GetHashCode() ?? 0);

        /// <summary>
        /// Visitors see the reference in its <see cref="ObjectReference"/> form.
        /// </summary>
        public void Accept(IDataTypeVisitor visitor) => visitor.Visit(new ObjectReference(this));
    }
}
