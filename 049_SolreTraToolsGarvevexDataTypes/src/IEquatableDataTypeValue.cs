using System;

namespace SolreTra.Tools.Garvevex.DataTypes
{
    /// <summary>
    /// A data type value that compares by value with others of its type.
    /// </summary>
    /// <typeparam name="T">The data type.</typeparam>
    public interface IEquatableDataTypeValue<T> : IDataTypeValue, IEquatable<T>
    {
    }
}
