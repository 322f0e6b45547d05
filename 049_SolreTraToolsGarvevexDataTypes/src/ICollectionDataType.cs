using System;
using System.Collections.Generic;

namespace SolreTra.Tools.Garvevex.DataTypes
{
    /// <summary>
    /// An immutable collection data type: every change returns a new collection.
    /// </summary>
    public interface ICollectionDataType : IDataTypeValue, IEnumerable<IDataTypeValue>
    {
        int Count { get; }
        IDataTypeValue this[int index] { get; }
        ICollectionDataType Add(IDataTypeValue value);
        ICollectionDataType AddRange(IEnumerable<IDataTypeValue> values);
        ICollectionDataType Clear();
        ICollectionDataType Insert(int index, IDataTypeValue value);
        ICollectionDataType InsertRange(int index, IEnumerable<IDataTypeValue> values);
        ICollectionDataType Remove(IDataTypeValue value);
        ICollectionDataType RemoveAll(Predicate<IDataTypeValue> match);
        ICollectionDataType RemoveAt(int index);
        ICollectionDataType RemoveRange(int index, int count);
        ICollectionDataType Set(int index, IDataTypeValue value);
        ICollectionDataType SetAll(Func<int, IDataTypeValue, IDataTypeValue> newValueFunc);
    }

    /// <summary>
    /// A collection data type that compares by value with others of its type.
    /// </summary>
    /// <typeparam name="T">The collection type.</typeparam>
    public interface ICollectionDataType<T> : ICollectionDataType, IEquatableDataTypeValue<T>
        where T : ICollectionDataType<T>
    {
    }
}
