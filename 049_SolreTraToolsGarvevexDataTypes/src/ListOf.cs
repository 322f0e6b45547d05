using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Linq;
using System.Text;

namespace SolreTra.Tools.Garvevex.DataTypes
{
    /// <summary>
    /// A list of one or more values of the same type.
    /// </summary>
    public class ListOf : ICollectionDataType<ListOf>, IEquatable<ListOf>
    {
        /// <summary>
        /// Gets the type of data.
        /// </summary>
        public DataType Type => DataType.ListOf;

        /// <summary>
        /// Gets the type of data stored in <see cref="values"/>.
        /// </summary>
        public DataType ValueType { get; }

        /// <summary>
        /// Gets the number of values in this list.
        /// </summary>
        public int Count => values.Count;

        /// <summary>
        /// Gets the <see cref="IDataTypeValue"/> at the specified index.
        /// </summary>
        /// <returns>The <see cref="IDataTypeValue"/> at <paramref name="index"/>.</returns>
        /// <param name="index">The zero-based index of the element to get.</param>
        public IDataTypeValue this[int index] => values[index];

        /// <summary>
        /// Invariant: no element is null, and every element's type is DataType.Null or assignable
        /// to ValueType. Every public way of creating or changing a list enforces this. Because the
        /// list is immutable, an instance never changes after construction, and derived lists never
        /// affect it.
        /// </summary>
        private readonly ImmutableList<IDataTypeValue> values;

        /// <summary>
        /// Initializes a new instance of the <see cref="ListOf"/> class.
        /// </summary>
        /// <param name="valueType">Type of data to store.</param>
        public ListOf(DataType valueType)
        {
            ValueType = valueType;
            // An empty list still carries a ValueType, so later additions are checked against it.
            // The constructor that takes only a sequence cannot produce an empty list.
            values = ImmutableList.Create<IDataTypeValue>();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ListOf"/> class.
        /// </summary>
        /// <exception cref="ArgumentNullException"><paramref name="source"/> is <see langword="null"/>.</exception>
        /// <exception cref="ArgumentException">Attempted to add a type not assignable to <paramref name="valueType"/> or <see cref="DataType.Null"/>.</exception>
        /// <param name="valueType">Type of data to store in this object.</param>
        /// <param name="source">The contents of this object. Must be assignable to <paramref name="valueType"/>.</param>
        public ListOf(DataType valueType, IEnumerable<IDataTypeValue> source)
        {
            ValueType = valueType;
            // The type check runs inside the Where predicate, and ToImmutableList enumerates
            // eagerly, so one bad element makes the constructor throw and no partly filled list
            // exists. Null entries are turned into Null.Instance before the check, so they always
            // pass.
            values = source.Select(v => v ?? Null.Instance).Where(
                (v, i) =>
                {
                    if (v.Type == DataType.Null || v.Type.IsAssignableTo(valueType))
                        return true;
                    // i counts positions in source, null entries included, so the reported index
                    // matches the caller's sequence.
                    throw new ArgumentException($"All values must be assignable to ({valueType}) or be {DataType.Null}. Found {v.Type} at index {i}.", "source");
                }).ToImmutableList();
        }

        /// <summary>
        /// Constructor used internally for chainable methods.
        /// </summary>
        /// <param name="valueType"> Type of data to store in this object.</param>
        /// <param name="source"> The contents of this object. Must be assignable to <paramref name="valueType"/> if that value is not <see cref="DataType.Null"/>.</param>
        private ListOf(DataType valueType, ImmutableList<IDataTypeValue> source)
        {
            // This constructor does no validation and uses the given list as it is. Only pass
            // lists whose elements are all non-null and are either of type Null or assignable to
            // valueType.
            ValueType = valueType;
            values = source;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ListOf"/> class.
        /// </summary>
        /// <exception cref="ArgumentNullException"><paramref name="source"/> is <see langword="null"/>.</exception>
        /// <exception cref="InvalidOperationException"><paramref name="source"/> is empty.</exception>
        /// <exception cref="ArgumentException">Attempted to add differing types of <see cref="IDataTypeValue"/>.</exception>
        /// <param name="source">The contents of this object.</param>
        public ListOf(IEnumerable<IDataTypeValue> source)
        {
            // The element type is taken from the first value. An empty source therefore fails here
            // with InvalidOperationException from First(), and a null source fails with
            // ArgumentNullException. If the first value is of type Null, ValueType becomes
            // DataType.Null.
            ValueType = (source.First() ?? Null.Instance).Type;
            values = source.Select(v => v ?? Null.Instance).Where(
                (v, i) =>
                {
                    // The lambda reads the ValueType property, so the assignment above must stay
                    // before the list is built.
                    if (v.Type == DataType.Null || v.Type.IsAssignableTo(ValueType))
                        return true;
                    throw new ArgumentException($"All values must be assignable to ({ValueType}) or be {DataType.Null}. Found {v.Type} at index {i}.", "source");
                }).ToImmutableList();
        }

        /// <summary>
        /// Adds a value to the end of the list.
        /// </summary>
        /// <returns>A version of this list with <paramref name="value"/> added.</returns>
        /// <param name="value">The value to add.</param>
        /// <exception cref="ArgumentException"><paramref name="value"/> is not assignable to <see cref="ValueType"/> or <see cref="DataType.Null"/>.</exception>
        public ListOf Add(IDataTypeValue value)
        {
            // Null is mapped to Null.Instance before the type check, so null is always accepted
            // and stored as a Null value.
            IDataTypeValue nonNullValue = value ?? Null.Instance;
            // A value of type Null passes whatever ValueType is. Any other value must be
            // assignable to ValueType.
            if (nonNullValue.Type != DataType.Null && !nonNullValue.Type.IsAssignableTo(ValueType))
                throw new ArgumentException($"The new value must be assignable to the type ({ValueType}) of existing list-of values or be {DataType.Null}. Found {nonNullValue.Type}.", "value");
            // The result is a new instance. This instance and its values are unchanged.
            return new ListOf(ValueType, values.Add(nonNullValue));
        }

        /// <summary>
        /// The explicit interface members forward to the typed methods, so both call paths share
        /// the same null mapping and type checks.
        /// </summary>
        ICollectionDataType ICollectionDataType.Add(IDataTypeValue value) => Add(value);

        /// <summary>
        /// Adds the specified values to the end of the list.
        /// </summary>
        /// <returns>A new version of this list with <paramref name="values"/> added.</returns>
        /// <param name="values">The values to add.</param>
        /// <exception cref="ArgumentNullException"><paramref name="values"/> is <see langword="null"/>.</exception>
        /// <exception cref="ArgumentException">One or more items in <paramref name="values"/> are not assignable to <see cref="ValueType"/> or <see cref="DataType.Null"/>.</exception>
        public ListOf AddRange(IEnumerable<IDataTypeValue> values) =>
            new ListOf(ValueType, this.values.AddRange(
                values.Select(v => v ?? Null.Instance).Select(
                    (v, i) =>
                    {
                        // Select is lazy, so this check runs while ImmutableList.AddRange
                        // enumerates. A bad item throws out of AddRange and this list is left as
                        // it was. The index in the message counts from the start of the added
                        // values, not from the position in the list.
                        if (v.Type == DataType.Null || v.Type.IsAssignableTo(ValueType))
                            return v;
                        throw new ArgumentException($"All values must be assignable to ({ValueType}) or be {DataType.Null}. Found {v.Type} at index {i}.", "values");
                    })));

        ICollectionDataType ICollectionDataType.AddRange(IEnumerable<IDataTypeValue> values) => AddRange(values);

        /// <summary>
        /// Removes all items from the list.
        /// </summary>
        /// <returns>A new, empty instance.</returns>
        public ListOf Clear() => new ListOf(ValueType, values.Clear());

        /// <summary>
        /// The cleared list keeps ValueType, so later additions are still checked against the same
        /// type.
        /// </summary>
        ICollectionDataType ICollectionDataType.Clear() => Clear();

        /// <summary>
        /// Gets whether this list contains the provided value.
        /// </summary>
        /// <returns>
        /// <see langword="true"/> if item is found in this instance; otherwise, <see langword="false"/>. If <paramref name="value"/> is <see langword="null"/>, returns <see langword="true"/> if any
        /// element is <see cref="DataType.Null"/>; otherwise, <see langword="false"/>.
        /// </returns>
        /// <param name="value">The object to locate in this list. The value can be null for a reference type.</param>
        public bool Contains(IDataTypeValue value) => values.Contains(value ?? Null.Instance);

        /// <summary>
        /// Gets whether any of the values match the conditions in <paramref name="match"/>.
        /// </summary>
        /// <returns><see langword="true"/> if value contains one or more elements that match the conditions defined by the specified predicate; otherwise, <see langword="false"/>.</returns>
        /// <param name="match"> The predicate that defines the conditions of the element to search for.</param>
        /// <exception cref="ArgumentNullException"><paramref name="match"/> is <see langword="null"/>.</exception>
        public bool Exists(Predicate<IDataTypeValue> match) => values.Exists(match);

        /// <summary>
        /// Searches for an element that matches the conditions defined by the specified predicate, and returns the first occurrence within the entire <see cref="ListOf"/>.
        /// </summary>
        /// <returns>The first element that matches the conditions defined by the specified predicate, if found; otherwise <see langword="null"/>.</returns>
        /// <param name="match"> The predicate that defines the conditions of the element to search for.</param>
        /// <exception cref="ArgumentNullException"><paramref name="match"/> is <see langword="null"/>.</exception>
        public IDataTypeValue Find(Predicate<IDataTypeValue> match) => values.Find(match);

        /// <summary>
        /// Returns a <see cref="IEnumerable{T}"/> containing all the elements that match the conditions defined by the specified predicate.
        /// </summary>
        /// <returns>
        /// A <see cref="IEnumerable{T}"/> containing all the elements that match the conditions defined by the specified predicate, if found;
        /// otherwise, an empty <see cref="IEnumerable{T}"/>.
        /// </returns>
        /// <exception cref="ArgumentNullException"><paramref name="match"/> is <see langword="null"/>.</exception>
        /// <param name="match">The predicate that defines the conditions of the element to search for.</param>
        public IEnumerable<IDataTypeValue> FindAll(Predicate<IDataTypeValue> match) => values.FindAll(match);

        /// <summary>
        /// Searches for an element that matches the conditions defined by the specified predicate, and returns the
        /// zero-based index of the first occurrence within the entire <see cref="ListOf"/>.
        /// </summary>
        /// <returns>
        /// The zero-based index of the first occurrence of an element that matches the conditions defined by match, if found;
        /// otherwise, –1.
        /// </returns>
        /// <exception cref="ArgumentNullException"><paramref name="match"/> is <see langword="null"/>.</exception>
        /// <param name="match"> The predicate that defines the conditions of the element to search for.</param>
        public int FindIndex(Predicate<IDataTypeValue> match) => values.FindIndex(match);

        /// <summary>
        /// Searches for an element that matches the conditions defined by the specified predicate, and returns the
        /// zero-based index of the first occurrence within the range of elements in the <see cref="ListOf"/> that extends from the specified
        /// index to the last element.
        /// </summary>
        /// <returns>
        /// The zero-based index of the first occurrence of an element that matches the conditions defined by match, if found; otherwise, –1.
        /// </returns>
        /// <exception cref="ArgumentOutOfRangeException"><paramref name="startIndex"/> is outside the range of valid indexes for the <see cref="ListOf"/>.</exception>
        /// <exception cref="ArgumentNullException"><paramref name="match"/> is <see langword="null"/>.</exception>
        /// <param name="startIndex">The zero-based starting index of the search.</param>
        /// <param name="match">The predicate that defines the conditions of the element to search for.</param>
        public int FindIndex(int startIndex, Predicate<IDataTypeValue> match) => values.FindIndex(startIndex, match);

        /// <summary>
        /// Searches for an element that matches the conditions defined by the specified predicate, and returns the zero-based index of the
        /// first occurrence within the range of elements in the <see cref="ListOf"/> that starts at the specified index and contains
        /// the specified number of elements.
        /// </summary>
        /// <returns>
        /// The zero-based index of the first occurrence of an element that matches the conditions defined by match, if found; otherwise, –1.
        /// </returns>
        /// <exception cref="ArgumentOutOfRangeException">
        /// <paramref name="startIndex"/> is outside the range of valid indexes for the <see cref="ListOf"/>. -or-<paramref name="count"/> is less than 0. -or- <paramref name="startIndex"/> and <paramref name="count"/> do not specify a valid section in the <see cref="ListOf"/>.
        /// </exception>
        /// <exception cref="ArgumentNullException"><paramref name="match"/> is <see langword="null"/>.</exception>
        /// <param name="startIndex">The zero-based starting index of the search.</param>
        /// <param name="count">The number of elements in the section to search.</param>
        /// <param name="match">The predicate that defines the conditions of the element to search for.</param>
        public int FindIndex(int startIndex, int count, Predicate<IDataTypeValue> match) => values.FindIndex(startIndex, count, match);

        /// <summary>
        /// Searches for an element that matches the conditions defined by the specified predicate, and returns the last occurrence within the entire <see cref="ListOf"/>.
        /// </summary>
        /// <returns>
        /// The last element that matches the conditions defined by match, if found; otherwise, <see langword="default"/>(<see cref="IDataTypeValue"/>).
        /// </returns>
        /// <exception cref="ArgumentNullException"><paramref name="match"/> is <see langword="null"/>.</exception>
        /// <param name="match">The predicate that defines the conditions of the element to search for.</param>
        public IDataTypeValue FindLast(Predicate<IDataTypeValue> match) => values.FindLast(match);

        /// <summary>
        /// Searches for an element that matches the conditions defined by the specified predicate, and returns the zero-based index of the last
        /// occurrence within the entire <see cref="ListOf"/>.
        /// </summary>
        /// <returns>
        /// The zero-based index of the last occurrence of an element that matches the conditions defined by match, if found; otherwise, –1.
        /// </returns>
        /// <exception cref="ArgumentNullException"><paramref name="match"/> is <see langword="null"/>.</exception>
        /// <param name="match">The predicate that defines the conditions of the element to search for.</param>
        public int FindLastIndex(Predicate<IDataTypeValue> match) => values.FindLastIndex(match);

        /// <summary>
        /// Searches for an element that matches the conditions defined by the specified predicate, and returns the zero-based index of the
        /// last occurrence within the range of elements in the <see cref="ListOf"/> that extends from the first element to the
        /// specified index.
        /// </summary>
        /// <returns>
        /// The zero-based index of the last occurrence of an element that matches the conditions defined by match, if found; otherwise, –1.
        /// </returns>
        /// <exception cref="ArgumentNullException"><paramref name="match"/> is <see langword="null"/>.</exception>
        /// <exception cref="ArgumentOutOfRangeException">
        /// <para>The <see cref="ListOf"/> is empty and <paramref name="startIndex"/> is not -1.</para>
        /// <para>-or-</para>
        /// <para><paramref name="startIndex"/> is outside the range of valid indexes for the <see cref="ListOf"/> while the <see cref="ListOf"/> contains values.</para>
        /// </exception>
        /// <param name="startIndex"> The zero-based starting index of the backward search.</param>
        /// <param name="match">The predicate that defines the conditions of the element to search for.</param>
        public int FindLastIndex(int startIndex, Predicate<IDataTypeValue> match) => values.FindLastIndex(startIndex, match);

        /// <summary>
        /// Searches for an element that matches the conditions defined by the specified predicate, and returns the zero-based index of the
        /// last occurrence within the range of elements in the <see cref="ListOf"/> that contains the specified number of elements and ends at the specified index.
        /// </summary>
        /// <returns>
        /// The zero-based index of the last occurrence of an element that matches the conditions defined by match, if found; otherwise, –1.
        /// </returns>
        /// <exception cref="ArgumentNullException"><paramref name="match"/> is <see langword="null"/>.</exception>
        /// <exception cref="ArgumentOutOfRangeException">
        /// <para>The <see cref="ListOf"/> is empty and <paramref name="startIndex"/> is not -1.</para>
        /// <para>-or-</para>
        /// <para><paramref name="startIndex"/> is outside the range of valid indexes for the <see cref="ListOf"/> while the <see cref="ListOf"/> contains values.</para>
        /// </exception>
        /// <param name="startIndex">The zero-based starting index of the search.</param>
        /// <param name="count">The number of elements in the section to search.</param>
        /// <param name="match">The predicate that defines the conditions of the element to search for.</param>
        public int FindLastIndex(int startIndex, int count, Predicate<IDataTypeValue> match) => values.FindLastIndex(startIndex, count, match);

        /// <summary>
        /// Gets the values in the range indicated by <paramref name="index"/> and <paramref name="count"/>.
        /// </summary>
        /// <returns>An <see cref="IEnumerable{T}"/> containing the values in the range indicated by <paramref name="index"/> and <paramref name="count"/>.</returns>
        /// <exception cref="ArgumentOutOfRangeException">
        /// <para><paramref name="index"/> is less than zero.</para>
        /// <para>-or-</para>
        /// <para><paramref name="count"/> is less than zero. -or- <paramref name="index"/> and <paramref name="count"/> don't denote a valid range of elements in the <see cref="ListOf"/>.</para>
        /// </exception>
        /// <param name="index">The starting zero-based index at which to begin the range.</param>
        /// <param name="count">The length of the range.</param>
        public IEnumerable<IDataTypeValue> GetRange(int index, int count) => values.GetRange(index, count);

        /// <summary>
        /// Gets the zero-based index of the first occurrence of a value in the <see cref="ListOf"/>.
        /// </summary>
        /// <returns> The zero-based index of the first occurrence of value within the entire <see cref="ListOf"/>
        /// if found; otherwise, -1.</returns>
        /// <param name="value">The value to locate in the <see cref="ListOf"/>.
        /// The value can be null for reference types.</param>
        public int IndexOf(IDataTypeValue value) => values.IndexOf(value ?? Null.Instance);

        /// <summary>
        /// Gets the zero-based index of the first occurrence of a value in the <see cref="ListOf"/> within the range of
        /// elements that extends from the specified index to the last element.
        /// </summary>
        /// <returns>
        /// The zero-based index of the first occurrence of value within the range of elements that extends from index to the last element
        /// if found; otherwise, -1.
        /// </returns>
        /// <param name="value">The value to locate in the <see cref="ListOf"/>. The value can be null for reference types.</param>
        /// <param name="index">The zero-based starting index of the search.</param>
        public int IndexOf(IDataTypeValue value, int index) => ImmutableList.IndexOf(values, value ?? Null.Instance, index);

        /// <summary>
        /// Gets the zero-based index of the first occurrence of a value in the <see cref="ListOf"/> within the range
        /// of elements that starts at the specified index and contains the specified number of elements.
        /// </summary>
        /// <returns>
        /// The zero-based index of the first occurrence of value within the range of elements in the <see cref="ListOf"/>
        /// that starts at index and contains count number of elements, if found; otherwise, -1.</returns>
        /// <param name="value">The value to locate in the <see cref="ListOf"/>. The value can be null for reference types.</param>
        /// <param name="index">The zero-based starting index of the search.</param>
        /// <param name="count">The number of elements in the section to search.</param>
        public int IndexOf(IDataTypeValue value, int index, int count) => ImmutableList.IndexOf(values, value ?? Null.Instance, index, count);

        /// <summary>
        /// Inserts an element into the <see cref="ListOf"/> at the specified index.
        /// </summary>
        /// <returns>A <see cref="ListOf"/> with <paramref name="value"/> inserted into the existing list.</returns>
        /// <param name="index">The zero-based index at which item should be inserted.</param>
        /// <param name="value">The value to insert.</param>
        /// <exception cref="ArgumentException"><paramref name="value"/> is not assignable to <see cref="ValueType"/> or <see cref="DataType.Null"/>.</exception>
        /// <exception cref="ArgumentOutOfRangeException"><paramref name="index"/> is less than 0.-or- <paramref name="index"/> is greater than <see cref="Count"/>.</exception>
        public ListOf Insert(int index, IDataTypeValue value)
        {
            // As in Add, null becomes Null.Instance before the check, so it is always accepted.
            IDataTypeValue nonNullValue = value ?? Null.Instance;
            if (nonNullValue.Type != DataType.Null && !nonNullValue.Type.IsAssignableTo(ValueType))
                throw new ArgumentException($"The new value must be of a type assignable to existing list-of values ({ValueType}) or {DataType.Null}. Found {nonNullValue.Type}.", "value");
            // Index == Count appends. Any other out-of-range index throws
            // ArgumentOutOfRangeException from ImmutableList.Insert, after the type check has
            // passed.
            return new ListOf(ValueType, values.Insert(index, nonNullValue));
        }

        ICollectionDataType ICollectionDataType.Insert(int index, IDataTypeValue value) => Insert(index, value);

        /// <summary>
        /// Inserts the elements of a collection into the <see cref="ListOf"/> at the specified index.
        /// </summary>
        /// <returns>A <see cref="ListOf"/> with <paramref name="values"/> inserted into the existing list.</returns>
        /// <param name="index">The zero-based index at which the new elements should be inserted.</param>
        /// <param name="values">The elements to insert.</param>
        /// <exception cref="ArgumentNullException"><paramref name="values"/> is <see langword="null"/>.</exception>
        /// <exception cref="ArgumentException">One or more items in <paramref name="values"/> is not assignable to <see cref="ValueType"/> or <see cref="DataType.Null"/>.</exception>
        public ListOf InsertRange(int index, IEnumerable<IDataTypeValue> values) =>
            new ListOf(ValueType, this.values.InsertRange(
                index,
                values.Select(v => v ?? Null.Instance).Select(
                    (v, i) =>
                    {
                        // As in AddRange, the check runs while InsertRange enumerates. i counts
                        // within the inserted values, not from the insertion index.
                        if (v.Type == DataType.Null || v.Type.IsAssignableTo(ValueType))
                            return v;
                        throw new ArgumentException($"New values must be of a type assignable to existing list-of values ({ValueType}) or {DataType.Null}. Found {v.Type} at index {i}.", "values");
                    })));

        ICollectionDataType ICollectionDataType.InsertRange(int index, IEnumerable<IDataTypeValue> values) => InsertRange(index, values);

        /// <summary>
        /// Gets the index of the last occurrence of a value in the <see cref="ListOf"/>.
        /// </summary>
        /// <returns>
        /// The zero-based index of the last occurrence of value within the entire <see cref="ListOf"/>, if found; otherwise, -1.
        /// </returns>
        /// <param name="value">The value to locate in the <see cref="ListOf"/>. The value can be null for reference types.</param>
        public int LastIndexOf(IDataTypeValue value) => values.LastIndexOf(value ?? Null.Instance);

        /// <summary>
        /// Gets the index of the last occurrence of a value in the <see cref="ListOf"/> within the range of elements that extends from the first element to the specified index.
        /// </summary>
        /// <returns>
        /// The zero-based index of the last occurrence of value within the range of elements that extends from the first element to index, if found; otherwise, -1.
        /// </returns>
        /// <param name="value">
        /// to locate in the <see cref="ListOf"/>. The value can be null for reference types.
        /// </param>
        /// <param name="index">
        /// The zero-based starting index of the backward search.
        /// </param>
        public int LastIndexOf(IDataTypeValue value, int index) => ImmutableList.LastIndexOf(values, value ?? Null.Instance, index);

        /// <summary>
        /// Gets the index of the last occurrence of a value in the <see cref="ListOf"/> within the range of elements that contains the specified number of elements and ends at the specified index.
        /// </summary>
        /// <returns>
        /// The zero-based index of the last occurrence of value within the range of elements that contains the specified number of elements and ends at index, if found; otherwise, -1.
        /// </returns>
        /// <param name="value">
        /// The value to locate in the <see cref="ListOf"/>. The value can be null for reference types.
        /// </param>
        /// <param name="index">
        /// The zero-based starting index of the search.
        /// </param>
        /// <param name="count">
        /// The number of elements in the section to search.
        /// </param>
        public int LastIndexOf(IDataTypeValue value, int index, int count) => ImmutableList.LastIndexOf(values, value ?? Null.Instance, index, count);

        /// <summary>
        /// Removes the first occurrence of a specific object from the <see cref="ListOf"/>.
        /// </summary>
        /// <returns>
        /// A new list without the first occurrence of <paramref name="value"/>.
        /// </returns>
        /// <param name="value">The value to remove from the <see cref="ListOf"/>. The value can be null for reference types.</param>
        public ListOf Remove(IDataTypeValue value) => new ListOf(ValueType, values.Remove(value ?? Null.Instance));

        ICollectionDataType ICollectionDataType.Remove(IDataTypeValue value) => Remove(value);

        /// <summary>
        /// Removes the all the elements that match the conditions defined by the specified predicate.
        /// </summary>
        /// <returns>
        /// A new list without the elements that match the conditions.
        /// </returns>
        /// <param name="match">
        /// The predicate that defines the conditions of the elements to remove.
        /// </param>
        public ListOf RemoveAll(Predicate<IDataTypeValue> match) => new ListOf(ValueType, values.RemoveAll(match));

        ICollectionDataType ICollectionDataType.RemoveAll(Predicate<IDataTypeValue> match) => RemoveAll(match);

        /// <summary>
        /// Removes the element at the specified index of the <see cref="ListOf"/>.
        /// </summary>
        /// <returns>A copy of this instance with the item at <paramref name="index"/> removed.</returns>
        /// <param name="index">index. The zero-based index of the element to remove.</param>
        public ListOf RemoveAt(int index) => new ListOf(ValueType, values.RemoveAt(index));

        ICollectionDataType ICollectionDataType.RemoveAt(int index) => RemoveAt(index);

        /// <summary>
        /// Removes a range of elements from the <see cref="ListOf"/>.
        /// </summary>
        /// <returns>
        /// A new <see cref="ListOf"/> without the removed range.
        /// </returns>
        /// <param name="index">
        /// The zero-based starting index of the range of elements to remove.
        /// </param>
        /// <param name="count">
        /// The number of elements to remove.
        /// </param>
        public ListOf RemoveRange(int index, int count) => new ListOf(ValueType, values.RemoveRange(index, count));

        ICollectionDataType ICollectionDataType.RemoveRange(int index, int count) => RemoveRange(index, count);

        /// <summary>
        /// Sets the value at the provided index in the list.
        /// </summary>
        /// <returns>The new list with the updated value.</returns>
        /// <param name="index">The zero-based index of the element to set.</param>
        /// <param name="value">The value to set.</param>
        /// <exception cref="ArgumentOutOfRangeException"><paramref name="index"/> is less than zero or greater than or equal to <see cref="Count"/>.</exception>
        /// <exception cref="ArgumentException"><paramref name="value"/> is not assignable to <see cref="ValueType"/> or <see cref="DataType.Null"/>.</exception>
        public ListOf Set(int index, IDataTypeValue value)
        {
            // The range check comes before the type check, so a bad index is reported even when
            // the value's type is also wrong. Index == Count is rejected here, whereas Insert
            // accepts it and appends.
            if (index < 0 || index >= Count)
            {
                throw new ArgumentOutOfRangeException(nameof(index), $"The specified index must be within the size of the list-of. Found {index}.");
            }

            // As in Add, null becomes Null.Instance before the check, so it is always accepted.
            IDataTypeValue nonNullValue = value ?? Null.Instance;
            if (nonNullValue.Type != DataType.Null && !nonNullValue.Type.IsAssignableTo(ValueType))
                throw new ArgumentException($"The new value must be of a type assignable to existing list-of values ({ValueType}) or {DataType.Null}. Found {nonNullValue.Type}.", "value");
            // SetItem produces a new list. The original keeps its old value at index.
            return new ListOf(ValueType, values.SetItem(index, nonNullValue));
        }

        ICollectionDataType ICollectionDataType.Set(int index, IDataTypeValue value) => Set(index, value);

        /// <summary>
        /// Recreates the values in a list by passing each value through a method.
        /// </summary>
        /// <remarks>
        /// If the method provided returns any values that are not assignable to the existing list, an exception will be thrown.
        /// </remarks>
        /// <returns>A new copy of the list if any values were changes or a reference to this list if all values were unchanged.</returns>
        /// <param name="newValueFunc">Function to get the new value for each existing value. The integer parameter is the list index and the <see cref="IDataTypeValue" /> is the exiting value at that index.</param>
        /// <exception cref="ArgumentNullException"><paramref name="newValueFunc"/> is <see langword="null"/>.</exception>
        /// <exception cref="InvalidOperationException"><paramref name="newValueFunc"/> returned a value that is not assignable to <see cref="ValueType"/> or <see cref="DataType.Null"/>.</exception>
        public ListOf SetAll(Func<int, IDataTypeValue, IDataTypeValue> newValueFunc)
        {
            // The builder starts as a copy of the current values. Writes go only to the builder,
            // so the loop always passes the callback the original element at each index.
            ImmutableList<IDataTypeValue>.Builder builder = values.ToBuilder();
            bool changed = false;
            for (var i = 0; i < values.Count; i++)
            {
                IDataTypeValue existingValue = values[i];
                // A null result from the callback is stored as Null.Instance, the same as null
                // passed to the other methods.
                IDataTypeValue newValue = newValueFunc(i, existingValue) ?? Null.Instance;
                // A value from the callback that fails the type check is reported as
                // InvalidOperationException, not ArgumentException. A throw part-way through
                // leaves this instance untouched, since only the builder has been written to.
                if (newValue.Type != DataType.Null && !newValue.Type.IsAssignableTo(ValueType))
                    throw new InvalidOperationException($"The new value must be of a type assignable to existing list-of values ({ValueType}) or {DataType.Null}. Found {newValue.Type}.");
                // The static object.Equals treats equal but distinct values as unchanged. That
                // slot keeps its existing element, and on its own it does not cause a new list to
                // be returned.
                if (!Equals(existingValue, newValue))
                {
                    builder[i] = newValue;
                    changed = true;
                }
            }

            // When no slot changed, the same instance is returned, so callers can detect "no
            // change" with ReferenceEquals. A new list is built only if at least one value
            // differs.
            return changed ? new ListOf(ValueType, builder.ToImmutableList()) : this;
        }

        ICollectionDataType ICollectionDataType.SetAll(Func<int, IDataTypeValue, IDataTypeValue> newValueFunc) => SetAll(newValueFunc);

        /// <summary>
        /// Tests whether the specified object is a <see cref="ListOf"/> and is equivalent to this instance.
        /// </summary>
        /// <returns><see langword="true"/> if <paramref name="obj"/> is equivalent to this instance; otherwise, <see langword="false"/>.</returns>
        /// <param name="obj">Another object to compare to.</param>
        /// <remarks>
        /// Two object instances are equal if they are both <see cref="ListOf"/>, <see cref="Count"/> is the same, and all contained
        /// <see cref="IDataTypeValue"/> are pairwise equivalent.
        /// </remarks>
        public override bool Equals(object obj) => obj is ListOf other && Equals(other);

        /// <summary>
        /// Returns whether this instance of <see cref="ListOf"/> is equal to another.
        /// </summary>
        /// <returns><see langword="true"/> if <paramref name="other"/> represents the same value as this instance; otherwise, <see langword="false"/>.</returns>
        /// <param name="other">The other instance of <see cref="ListOf"/> to compare.</param>
        public bool Equals(ListOf other)
        {
            // Equality compares only the elements and ignores ValueType, so two empty lists built
            // with different value types are equal. GetHashCode also leaves ValueType out, which
            // keeps the two consistent.
            if (ReferenceEquals(this, other))
                return true;
            if (other == null)
                return false;
            // A length mismatch returns false before any element is compared.
            if (Count != other.Count)
                return false;
            // SequenceEqual walks both lists in order and compares each pair with the default
            // equality comparer, so the elements' own Equals decides the result. The same values
            // in a different order are not equal.
            return this.SequenceEqual(other);
        }

        /// <summary>
        /// Returns a hash code for this instance.
        /// </summary>
        /// <returns>A hash code for this instance, suitable for use in hashing algorithms and data structures such as a hash table.</returns>
        public override int GetHashCode()
        {
            // unchecked lets the multiply-add wrap around rather than throw OverflowException when
            // the build has overflow checking turned on.
            unchecked
            {
                // The hash depends on element order. It starts from a fixed seed, and for each
                // element multiplies by a constant and then adds that element's hash. An empty
                // list always hashes to the seed. For a single element a, the result is seed *
                // -1521134295 + a.GetHashCode(), truncated to 32 bits.
                var hash = -1743958098;
                foreach (IDataTypeValue v in values)
                {
                    hash *= -1521134295;
                    // Elements are never null, because null inputs are stored as Null.Instance, so
                    // this call cannot hit a null reference.
                    hash += v.GetHashCode();
                }

                return hash;
            }
        }

        /// <summary>
        /// Returns a string that represents the current <see cref="ListOf"/>.
        /// </summary>
        /// <returns>A string that represents the current <see cref="ListOf"/>.</returns>
        /// <remarks>String is built to mimic the format of a <c>dataType=ListOf</c> value from the Garvevex Web API. It includes square braces and each list item separated by a comma. The list values are other dataTypes.</remarks>
        public override string ToString()
        {
            // An empty list renders as an empty string rather than "[]".
            if (Count == 0)
                return ""; // Equivalent to sending a null value
            // For example, values whose ToString gives 1, 2 and 3 produce "[1, 2, 3]", and a
            // single value gives "[1]".
            var sb = new StringBuilder("[");
            var first = true;
            foreach (IDataTypeValue value in values)
            {
                // The separator goes before every value except the first, so the output has no
                // trailing ", ".
                if (first)
                    first = false;
                else
                    sb.Append(", ");
                // Null entries render through Null.Instance's ToString, never as a null reference.
                sb.Append(value.ToString());
            }

            sb.Append(']');
            return sb.ToString();
        }

        /// <inheritdoc/>
        public IEnumerator<IDataTypeValue> GetEnumerator() => values.GetEnumerator();

        /// <summary>
        /// The non-generic enumerator uses the typed one, so both iterate the same elements in the
        /// same order.
        /// </summary>
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();

        /// <summary>
        /// Accepts the specified visitor.
        /// </summary>
        /// <param name="visitor">The visitor.</param>
        /// <remarks>
        /// Calls <see cref="IDataTypeVisitor.Visit(ListOf)"/> and if that method returns <see langword="true"/>,
        /// calls <see cref="IDataTypeVisitor.EndVisit"/> after visiting all contained values.
        /// </remarks>
        public void Accept(IDataTypeVisitor visitor)
        {
            // If Visit returns false, the contained values are skipped and EndVisit is not called,
            // so each EndVisit pairs with a Visit that returned true.
            if (!visitor.Visit(this))
                return;
            // Each value accepts the same visitor, so a nested ListOf produces its own
            // Visit/EndVisit pair inside this one.
            foreach (IDataTypeValue value in values)
                value.Accept(visitor);
            // EndVisit runs only after every contained value has been visited.
            visitor.EndVisit();
        }
    }
}
