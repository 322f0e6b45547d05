/*
 * Keeps an ordered sequence of data type values in an ImmutableList. Each change returns a List
 * and never alters this one, so instances can share storage. Every way in turns a null element
 * into Null.Instance, which lets hashing, printing and visiting call into each element without a
 * check. The explicit ICollectionDataType members forward to the typed ones, so callers that use
 * the interface also get List instances.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Linq;

namespace SolreTra.Tools.Garvevex.DataTypes
{
    /// <summary>
    /// An untyped, immutable list of values of any data type; every change returns a new list.
    /// A null element is kept as <see cref="Null.Instance"/>.
    /// </summary>
    public class List : ICollectionDataType<List>
    {
        /// <summary>
        /// The empty list.
        /// </summary>
        public static readonly List Empty = new List();

        /// <summary>
        /// Never null and never holds a null element; every member reads it without checks.
        /// </summary>
        private readonly ImmutableList<IDataTypeValue> values;

        /// <summary>
        /// Initializes a new empty instance of the <see cref="List"/> class.
        /// </summary>
        public List()
        {
            values = ImmutableList<IDataTypeValue>.Empty;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="List"/> class.
        /// </summary>
        /// <param name="source">The values; each must be an <see cref="IDataTypeValue"/> or null.</param>
        public List(IEnumerable source)
        {
            // ToImmutableList runs the selection at once, so a bad element throws
            // ArgumentException inside the constructor and the message names its type and index,
            // for example an int at index 2; a null source throws from Cast.
            values = source.Cast<object>().Select((v, i) => v == null ? Null.Instance : v as IDataTypeValue
                ?? throw new ArgumentException($"All values must be data type values. Found {v.GetType()} at index {i}.", nameof(source))).ToImmutableList();
        }

        /// <summary>
        /// Wraps the given list without copying it; the list can be shared because an ImmutableList
        /// cannot be changed.
        /// </summary>
        private List(ImmutableList<IDataTypeValue> source)
        {
            values = source;
        }

        /// <inheritdoc />
        public DataType Type => DataType.List;

        /// <inheritdoc />
        public int Count => values.Count;

        /// <inheritdoc />
        public IDataTypeValue this[int index] => values[index];

        public List Add(IDataTypeValue value) => new List(values.Add(value ?? Null.Instance));

        public List AddRange(IEnumerable<IDataTypeValue> values) => new List(this.values.AddRange(values.Select(v => v ?? Null.Instance)));

        /// <summary>
        /// Returns the shared Empty list instead of building a new one.
        /// </summary>
        public List Clear() => Empty;

        public List Insert(int index, IDataTypeValue value) => new List(values.Insert(index, value ?? Null.Instance));

        public List InsertRange(int index, IEnumerable<IDataTypeValue> values) => new List(this.values.InsertRange(index, values.Select(v => v ?? Null.Instance)));

        /// <summary>
        /// Removes only the first element whose Equals matches the value; when no element matches,
        /// a new List still wraps the same contents.
        /// </summary>
        public List Remove(IDataTypeValue value) => new List(values.Remove(value ?? Null.Instance));

        /// <summary>
        /// The predicate never receives null, because no element is null.
        /// </summary>
        public List RemoveAll(Predicate<IDataTypeValue> match) => new List(values.RemoveAll(match));

        /// <summary>
        /// An index outside 0 to Count-1 makes the ImmutableList throw ArgumentOutOfRangeException,
        /// and the same holds for Set.
        /// </summary>
        public List RemoveAt(int index) => new List(values.RemoveAt(index));

        public List RemoveRange(int index, int count) => new List(values.RemoveRange(index, count));

        public List Set(int index, IDataTypeValue value) => new List(values.SetItem(index, value ?? Null.Instance));

        /// <summary>
        /// Sets every value from the function; gives this list when nothing changed.
        /// </summary>
        public List SetAll(Func<int, IDataTypeValue, IDataTypeValue> newValueFunc)
        {
            // The function receives each index and value; a null result becomes Null.Instance.
            var newValues = values.Select((v, i) => newValueFunc(i, v) ?? Null.Instance).ToImmutableList();
            // Elements are compared with Equals, so a function that returns values equal to the
            // old ones, such as equal copies of [1, 2], gives back this same instance.
            return newValues.SequenceEqual(values) ? this : new List(newValues);
        }

        ICollectionDataType ICollectionDataType.Add(IDataTypeValue value) => Add(value);
        ICollectionDataType ICollectionDataType.AddRange(IEnumerable<IDataTypeValue> values) => AddRange(values);
        ICollectionDataType ICollectionDataType.Clear() => Clear();
        ICollectionDataType ICollectionDataType.Insert(int index, IDataTypeValue value) => Insert(index, value);
        ICollectionDataType ICollectionDataType.InsertRange(int index, IEnumerable<IDataTypeValue> values) => InsertRange(index, values);
        ICollectionDataType ICollectionDataType.Remove(IDataTypeValue value) => Remove(value);
        ICollectionDataType ICollectionDataType.RemoveAll(Predicate<IDataTypeValue> match) => RemoveAll(match);
        ICollectionDataType ICollectionDataType.RemoveAt(int index) => RemoveAt(index);
        ICollectionDataType ICollectionDataType.RemoveRange(int index, int count) => RemoveRange(index, count);
        ICollectionDataType ICollectionDataType.Set(int index, IDataTypeValue value) => Set(index, value);
        ICollectionDataType ICollectionDataType.SetAll(Func<int, IDataTypeValue, IDataTypeValue> newValueFunc) => SetAll(newValueFunc);

        /// <inheritdoc />
        public override bool Equals(object obj) => obj is List list && Equals(list);

        /// <inheritdoc />
        public bool Equals(List other) => ReferenceEquals(this, other) || (!(other is null) && values.SequenceEqual(other.values));

        /// <inheritdoc />
        public override int GetHashCode() => values.Aggregate(-1066384577, (hash, v) => (hash * -1521134295) + v.GetHashCode());

        /// <inheritdoc />
        public override string ToString() => Count == 0 ? "" : "[" + string.Join(", ", values) + "]";

        /// <inheritdoc />
        public IEnumerator<IDataTypeValue> GetEnumerator() => values.GetEnumerator();

        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();

        /// <inheritdoc />
        public void Accept(IDataTypeVisitor visitor)
        {
            // Visit decides whether to descend; only when it returns true are the elements visited
            // in order and EndVisit called, so a nested collection adds its own Visit and EndVisit
            // pair inside the outer pair.
            if (visitor.Visit(this))
            {
                foreach (var value in values)
                {
                    value.Accept(visitor);
                }
                visitor.EndVisit();
            }
        }
    }
}
