namespace SolreTra.Tools.Garvevex.DataTypes
{
    /// <summary>
    /// A reference to an object in one of the <see cref="ObjectReferenceFormat"/> forms.
    /// </summary>
    public interface IObjectReference : IDataTypeValue
    {
        /// <summary>
        /// Gets the form of the reference, which tells its concrete type.
        /// </summary>
        ObjectReferenceFormat Format { get; }
    }
}
