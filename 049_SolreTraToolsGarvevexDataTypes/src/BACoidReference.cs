namespace SolreTra.Tools.Garvevex.DataTypes
{
    /// <summary>
    /// A reference to an object by its BACoid alone.
    /// </summary>
    public class BACoidReference : IObjectReference
    {
        public BACoidReference(BACoid value)
        {
            Value = value;
        }

        public BACoid Value { get; }

        public ObjectReferenceFormat Format => ObjectReferenceFormat.BACoid;

        public DataType Type => DataType.ObjectReference;

        public override string ToString() => Value.ToString();

        public override bool Equals(object obj) => obj is BACoidReference other && Equals(Value, other.Value);

        public override int GetHashCode() => Value?.GetHashCode() ?? 0;

        /// <summary>
        /// Visitors see the reference in its <see cref="ObjectReference"/> form.
        /// </summary>
        public void Accept(IDataTypeVisitor visitor) => visitor.Visit(new ObjectReference(this));
    }
}
