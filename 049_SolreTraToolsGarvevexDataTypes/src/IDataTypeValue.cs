namespace SolreTra.Tools.Garvevex.DataTypes
{
    /// <summary>
    /// A value of one of the Garvevex data types.
    /// </summary>
    public interface IDataTypeValue : IDataTypeVisitable
    {
        /// <summary>
        /// Gets the data type of the value.
        /// </summary>
        DataType Type { get; }
    }
}
