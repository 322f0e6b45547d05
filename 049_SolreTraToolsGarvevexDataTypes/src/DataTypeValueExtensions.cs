namespace SolreTra.Tools.Garvevex.DataTypes
{
    /// <summary>
    /// Conversions called on a value, as the device requests (052, 054) call them.
    /// </summary>
    public static class DataTypeValueExtensions
    {
        /// <summary>
        /// Changes the value to <typeparamref name="T"/> as <see cref="Convert.ChangeType(object, System.Type)"/> does.
        /// </summary>
        public static T ChangeType<T>(this IDataTypeValue value) => Convert.ChangeType<T>(value)!;
    }
}
