namespace SolreTra.Tools.Garvevex.DataTypes
{
    /// <summary>
    /// A reference to an object by its fully qualified name.
    /// </summary>
    public class FullyQualifiedReference : IObjectReference
    {
        public FullyQualifiedReference(string value)
        {
            Value = value;
        }

        public string Value { get; }

        public ObjectReferenceFormat Format => ObjectReferenceFormat.FullyQualified;

        public DataType Type => DataType.ObjectReference;

        public override string ToString() => Value;

        public override bool Equals(object obj) => obj is FullyQualifiedReference other && Value == other.Value;

        public override int GetHashCode() => Value?.GetHashCode() ?? 0;

        /// <summary>
        /// Visitors see the reference in its <see cref="ObjectReference"/> form.
        /// </summary>
        public void Accept(IDataTypeVisitor visitor) => visitor.Visit(new ObjectReference(this));
    }
}
