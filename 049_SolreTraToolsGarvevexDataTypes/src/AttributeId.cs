using System.Globalization;

namespace SolreTra.Tools.Garvevex.DataTypes
{
    /// <summary>
    /// Identifies the attribute of an <see cref="AttributeReference"/>.
    /// </summary>
    public struct AttributeId
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="AttributeId"/> struct.
        /// </summary>
        public AttributeId(uint value)
        {
            Value = value;
        }

        /// <summary>
        /// Gets the attribute number.
        /// </summary>
        public uint Value { get; }

        /// <summary>
        /// Gets the number as invariant text.
        /// </summary>
        public string AsString() => Value.ToString(CultureInfo.InvariantCulture);

        /// <inheritdoc />
        public override string ToString() => AsString();
    }
}
