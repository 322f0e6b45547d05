using System;

namespace SolreTra.Tools.Garvevex.DataTypes
{
    /// <summary>
    /// A data type value that wraps one primitive .NET value.
    /// </summary>
    /// <typeparam name="T">The data type.</typeparam>
    /// <typeparam name="TPrimitive">The wrapped primitive type.</typeparam>
    public interface IPrimitiveDataTypeValue<T, TPrimitive> : IEquatableDataTypeValue<T>, IComparable<T>
    {
        /// <summary>
        /// Gets the primitive value.
        /// </summary>
        TPrimitive Value { get; }
    }
}
