using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Linq;

namespace SolreTra.Tools.Garvevex.DataTypes
{
    /// <summary>
    /// A Garvevex Data Type that is an ordered collection of values based on an immutable list.
    /// </summary>
    public class Array : ICollectionDataType<Array>
    {
        /// <summary>
        /// Every element is either Null.Instance or a value whose type is assignable to ValueType,
        /// and a null reference is never stored. The public constructors and mutators all enforce
        /// this, so the read methods can rely on it without checking.
        /// </summary>
        private readonly ImmutableList<IDataTypeValue> values;

        /// <summary>
        /// Gets the type of value in the array.
        /// </summary>
        public DataType Type => DataType.Array;

        /// <summary>
        /// Gets the type of the values in the array.
        /// </summary>
        public DataType ValueType { get; }

        /// <summary>
        /// Gets the number of values in the array.
        /// </summary>
        public int Count => values.Count;

        /// <summary>
        /// Return the value at the specified index.
        /// </summary>
        /// <param name="index">The index of the desired value.</param>
        /// <returns>The value at the given index, if it exists.</returns>
        public IDataTypeValue this[int index] => values[index];

        /// <summary>
        /// Initializes a new instance of the <see cref="Array"/> class.
        /// </summary>
        /// <param name="valueType">The type of allowed values.</param>
        public Array(DataType valueType)
        {
            ValueType = valueType;
            // The array starts empty, so there is nothing to check against valueType here.
            values = ImmutableList<IDataTypeValue>.Empty;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Array"/> class.
        /// </summary>
        /// <param name="valueType">The type of allowed values.</param>
        /// <param name="source">The initial values of the array.</param>
        public Array(DataType valueType, IEnumerable<IDataTypeValue> source)
        {
            ValueType = valueType;
            // A null element becomes Null.Instance before the type check, so it is always
            // accepted. The index in the error message is the element's position in source. The
            // list is built by enumerating once, and the first element that fails stops
            // construction, so no partly checked array is created.
            values = source.Select(v => v ?? Null.Instance).Select(GetValueWithTypeCheck).ToImmutableList();
            IDataTypeValue GetValueWithTypeCheck(IDataTypeValue v, int index)
            {
                if (v.Type != DataType.Null && !v.Type.IsAssignableTo(ValueType))
                {
                    throw new ArgumentException($"All values must be assignable to ({ValueType}) or be {DataType.Null}. Found {v.Type} at index {index}.", nameof(source));
                }

                return v;
            }
        }

        /// <summary>
        /// Skips all checks. Pass only lists whose elements already meet the element rule for
        /// valueType, such as the result of an ImmutableList operation on this array's values plus
        /// values that were checked.
        /// </summary>
        private Array(DataType valueType, ImmutableList<IDataTypeValue> source)
        {
            ValueType = valueType;
            values = source;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Array"/> class.
        /// </summary>
        /// <param name="source">The initial values of the array.</param>
        public Array(IEnumerable<IDataTypeValue> source)
        {
            // ValueType is the type of the first element, not a type common to all elements. Later
            // elements must be assignable to that type. If the first element is a Null value,
            // ValueType becomes DataType.Null. An empty source makes First throw
            // InvalidOperationException.
            ValueType = (source.First() ?? Null.Instance).Type;
            // Same rule as the typed constructor, but checked against the type taken from the
            // first element. The first element always passes its own check.
            values = source.Select(v => v ?? Null.Instance).Select(GetValueWithTypeCheck).ToImmutableList();
            IDataTypeValue GetValueWithTypeCheck(IDataTypeValue v, int index)
            {
                if (v.Type != DataType.Null && !v.Type.IsAssignableTo(ValueType))
                {
                    throw new ArgumentException($"All values must be assignable to ({ValueType}) or be {DataType.Null}. Found {v.Type} at index {index}.", nameof(source));
                }

                return v;
            }
        }

        /// <summary>
        /// Adds a value to the end of the array. If the value is <c>null</c>, it will be added as <see cref="Null.Instance"/>.
        /// </summary>
        /// <param name="value">The value to add the the array. If value is <c>null</c>, it will be added as <see cref="Null.Instance"/>.</param>
        /// <returns>A new array including the added value.</returns>
        public Array Add(IDataTypeValue value)
        {
            var usedValue = value ?? Null.Instance;
            // DataType.Null is exempt from the assignability check, so an empty slot can be added
            // to an array of any element type.
            if (usedValue.Type != DataType.Null && !usedValue.Type.IsAssignableTo(ValueType))
            {
                throw new ArgumentException($"The new value must be assignable to the type ({ValueType}) of existing array values or be {DataType.Null}. Found {usedValue.Type}.", nameof(value));
            }

            // The current array is left unchanged. The result shares structure with it through
            // ImmutableList.
            return new Array(ValueType, values.Add(usedValue));
        }

        /// <summary>
        /// The explicit interface members forward to the typed methods, so callers that use the
        /// interface get the same null handling and type checks.
        /// </summary>
        ICollectionDataType ICollectionDataType.Add(IDataTypeValue value) => Add(value);

        /// <summary>
        /// Adds values to the end of the array. If any value is <c>null</c>, they will be added as <see cref="Null.Instance"/>.
        /// </summary>
        /// <param name="values">The values to add the the array. If any value is <c>null</c>, they will be added as <see cref="Null.Instance"/>.</param>
        /// <returns>A new array including the added values.</returns>
        public Array AddRange(IEnumerable<IDataTypeValue> values)
        {
            // The check runs lazily while ImmutableList.AddRange enumerates. A failing value
            // throws before any array is returned, and this array is not modified. The index in
            // the message is the position within the added values, not the position in the
            // resulting array. For example, the second added value to an array of 3 is reported as
            // index 1, not 4.
            return new Array(ValueType, this.values.AddRange(values.Select(v => v ?? Null.Instance).Select(GetValueWithTypeCheck)));
            IDataTypeValue GetValueWithTypeCheck(IDataTypeValue v, int index)
            {
                if (v.Type != DataType.Null && !v.Type.IsAssignableTo(ValueType))
                {
                    throw new ArgumentException($"All values must be assignable to ({ValueType}) or be {DataType.Null}. Found {v.Type} at index {index}.", nameof(values));
                }

                return v;
            }
        }

        ICollectionDataType ICollectionDataType.AddRange(IEnumerable<IDataTypeValue> values) => AddRange(values);

        /// <summary>
        /// Removes all values from the array.
        /// </summary>
        /// <returns>An empty array.</returns>
        public Array Clear() => new Array(ValueType, values.Clear());

        ICollectionDataType ICollectionDataType.Clear() => Clear();

        /// <summary>
        /// Determines if an array contains a specific value.
        /// </summary>
        /// <param name="value">The value to locate.</param>
        /// <returns><c>true</c> if the array contains the value; otherwise, <c>false</c></returns>
        public bool Contains(IDataTypeValue value) => values.Contains(value ?? Null.Instance);

        /// <summary>
        /// Determines whether the array contains elements that match the conditions defined by the specified predicate.
        /// </summary>
        /// <param name="match">The <see cref="Predicate{T}"/> delegate that defines the conditions of the elements to search for.</param>
        /// <returns><c>true</c> if the array contains one or more elements that match the conditions defined by the specified predicate; otherwise, <c>false</c></returns>
        public bool Exists(Predicate<IDataTypeValue> match) => values.Exists(match);

        /// <summary>
        /// Searches for an element that matches the conditions defined by the specified predicate, and returns the first occurrence within array.
        /// </summary>
        /// <param name="match">The <see cref="Predicate{T}"/> delegate that defines the conditions of the element to search for.</param>
        /// <returns>The first element that matches the conditions defined by the specified predicate, if found; otherwise, the default value for type T.</returns>
        public IDataTypeValue Find(Predicate<IDataTypeValue> match) => values.Find(match);

        /// <summary>
        /// Retrieves all the elements that match the conditions defined by the specified predicate.
        /// </summary>
        /// <param name="match">The <see cref="Predicate{T}"/> delegate that defines the conditions of the elements to search for.</param>
        /// <returns>An <see cref="IEnumerable{IDataTypeValue}"/> containing all the elements that match the conditions defined by the specified predicate if found; otherwise, an empty <see cref="IEnumerable{IDataTypeValue}"/>.</returns>
        public IEnumerable<IDataTypeValue> FindAll(Predicate<IDataTypeValue> match) => values.FindAll(match);

        /// <summary>
        /// Searches for an element that matches the conditions defined by the specified predicate, and returns the zero-based index of the first occurrence within array.
        /// </summary>
        /// <param name="match">The <see cref="Predicate{T}"/> delegate that defines the conditions of the element to search for.</param>
        /// <returns>The zero-based index of the first occurrence of an element that matches the conditions defined by match, if found; otherwise, -1.</returns>
        public int FindIndex(Predicate<IDataTypeValue> match) => values.FindIndex(match);

        /// <summary>
        /// Searches for an element that matches the conditions defined by the specified predicate, and returns the zero-based index of the first occurrence within the range of elements in array that extends from the specified index to the last element.
        /// </summary>
        /// <param name="startIndex">The zero-based starting index of the search.</param>
        /// <param name="match">The predicate that defines the conditions of the element to search for.</param>
        /// <returns>The zero-based index of the first occurrence of an element that matches the conditions defined by match, if found; otherwise, -1.</returns>
        public int FindIndex(int startIndex, Predicate<IDataTypeValue> match) => values.FindIndex(startIndex, match);

        /// <summary>
        /// Searches for an element that matches the conditions defined by the specified predicate, and returns the zero-based index of the first occurrence within the range of elements in array that starts at the specified index and contains the specified number of elements.
        /// </summary>
        /// <param name="startIndex">The zero-based starting index of the search.</param>
        /// <param name="count">The number of elements in the section to search.</param>
        /// <param name="match">The predicate that defines the conditions of the element to search for.</param>
        /// <returns>The zero-based index of the first occurrence of an element that matches the conditions defined by match, if found; otherwise, -1.</returns>
        public int FindIndex(int startIndex, int count, Predicate<IDataTypeValue> match) => values.FindIndex(startIndex, count, match);

        /// <summary>
        /// Searches for an element that matches the conditions defined by the specified predicate, and returns the last occurrence within array.
        /// </summary>
        /// <param name="match">The <see cref="Predicate{T}"/> delegate that defines the conditions of the element to search for.</param>
        /// <returns>The last element that matches the conditions defined by the specified predicate, if found; otherwise, the default value for type T.</returns>
        public IDataTypeValue FindLast(Predicate<IDataTypeValue> match) => values.FindLast(match);

        /// <summary>
        /// Searches for an element that matches the conditions defined by the specified predicate, and returns the zero-based index of the last occurrence within array.
        /// </summary>
        /// <param name="match">The predicate that defines the conditions of the element to search for.</param>
        /// <returns>The zero-based index of the last occurrence of an element that matches the conditions defined by match, if found; otherwise, -1.</returns>
        public int FindLastIndex(Predicate<IDataTypeValue> match) => values.FindLastIndex(match);

        /// <summary>
        /// Searches for an element that matches the conditions defined by the specified predicate, and returns the zero-based index of the last occurrence within the range of elements in array that extends from the first element to the specified index.
        /// </summary>
        /// <param name="startIndex">The zero-based starting index of the backward search.</param>
        /// <param name="match">The predicate that defines the conditions of the element to search for.</param>
        /// <returns>The zero-based index of the last occurrence of an element that matches the conditions defined by match, if found; otherwise, -1.</returns>
        public int FindLastIndex(int startIndex, Predicate<IDataTypeValue> match) => values.FindLastIndex(startIndex, match);

        /// <summary>
        /// Searches for an element that matches the conditions defined by the specified predicate, and returns the zero-based index of the last occurrence within the range of elements in the <see cref="Array"/> that contains the specified number of elements and ends at the specified index.
        /// </summary>
        /// <param name="startIndex">The zero-based starting index of the backward search.</param>
        /// <param name="count">The number of elements in the section to search.</param>
        /// <param name="match">The predicate that defines the conditions of the element to search for.</param>
        /// <returns>The zero-based index of the last occurrence of an element that matches the conditions defined by match, if found; otherwise, -1.</returns>
        public int FindLastIndex(int startIndex, int count, Predicate<IDataTypeValue> match) => values.FindLastIndex(startIndex, count, match);

        /// <summary>
        /// Create an enumerable from the sequence of elements of this <see cref="Array"/> given inclusive zero-based starting index and number of elements in the enumeration.
        /// </summary>
        /// <param name="index">The inclusive zero-based starting index.</param>
        /// <param name="count">The number of elements in the enumeration.</param>
        /// <returns>An enumerable of the specified range.</returns>
        public IEnumerable<IDataTypeValue> GetRange(int index, int count) => values.GetRange(index, count);

        /// <summary>
        /// Gets the zero-based index of the first occurrence of a value in this <see cref="Array"/>, using the default equality comparer.
        /// </summary>
        /// <param name="value">The value to locate in the <see cref="Array"/>. For reference types, a <c>null</c> reference is permitted.</param>
        /// <returns>The zero-based index of item in the sorted <see cref="Array"/>, if item is found; otherwise, -1.</returns>
        public int IndexOf(IDataTypeValue value) => values.IndexOf(value ?? Null.Instance);

        /// <summary>
        /// Gets the zero-based index of the first occurrence of a value in the range of array elements that extends from the specified index to the last element, using the default equality comparer.
        /// </summary>
        /// <param name="value">The value to locate in the <see cref="Array"/>. For reference types, a <c>null</c> reference is permitted.</param>
        /// <param name="index">The zero-based starting index of the search.</param>
        /// <returns>The zero-based index of the first occurrence of item within the range of elements in the <see cref="Array"/> that extends from index to the last element, if found; otherwise, -1.</returns>
        public int IndexOf(IDataTypeValue value, int index) => values.IndexOf(value ?? Null.Instance, index);

        /// <summary>
        /// Gets the zero-based index of the first occurrence of a value in the range of array elements that starts at the specified index and contains the specified number of elements, using the default equality comparer.
        /// </summary>
        /// <param name="value">The value to locate in the <see cref="Array"/>. For reference types, a <c>null</c> reference is permitted.</param>
        /// <param name="index">The zero-based starting index of the search.</param>
        /// <param name="count">The number of elements in the section to search.</param>
        /// <returns>The zero-based index of the first occurrence of item within the range of elements in the <see cref="Array"/> that starts at index and contains count number of elements, if found; otherwise, -1.</returns>
        public int IndexOf(IDataTypeValue value, int index, int count) => values.IndexOf(value ?? Null.Instance, index, count);

        /// <summary>
        /// Inserts a value into the <see cref="Array"/> at the specified index. If the value is <c>null</c>, it will be inserted as <see cref="Null.Instance"/>.
        /// </summary>
        /// <param name="index">The zero-based index at which value should be inserted.</param>
        /// <param name="value">The value to insert. If value is <c>null</c>, it will be inserted as <see cref="Null.Instance"/>.</param>
        public Array Insert(int index, IDataTypeValue value)
        {
            var usedValue = value ?? Null.Instance;
            if (usedValue.Type != DataType.Null && !usedValue.Type.IsAssignableTo(ValueType))
            {
                throw new ArgumentException($"The new value must be of a type assignable to existing array values ({ValueType}) or {DataType.Null}. Found {usedValue.Type}.", nameof(value));
            }

            return new Array(ValueType, values.Insert(index, usedValue));
        }

        ICollectionDataType ICollectionDataType.Insert(int index, IDataTypeValue value) => Insert(index, value);

        /// <summary>
        /// Inserts a range of values into the <see cref="Array"/> beginning at the specified index. If any value is <c>null</c>, it will be inserted as <see cref="Null.Instance"/>.
        /// </summary>
        /// <param name="index">The zero-based index at which value should be inserted.</param>
        /// <param name="values">The value to insert. If the value is <c>null</c>, it will be inserted as <see cref="Null.Instance"/>.</param>
        public Array InsertRange(int index, IEnumerable<IDataTypeValue> values)
        {
            // As in AddRange, the reported index i is the position within the inserted values. The
            // final position of that value is index + i. For example, inserting at 5 and failing
            // on i = 2 refers to slot 7 of the result.
            return new Array(ValueType, this.values.InsertRange(index, values.Select(v => v ?? Null.Instance).Select(GetValueWithTypeCheck)));
            IDataTypeValue GetValueWithTypeCheck(IDataTypeValue v, int i)
            {
                if (v.Type != DataType.Null && !v.Type.IsAssignableTo(ValueType))
                {
                    throw new ArgumentException($"New values must be of a type assignable to existing array values ({ValueType}) or {DataType.Null}. Found {v.Type} at index {i}.", nameof(values));
                }

                return v;
            }
        }

        ICollectionDataType ICollectionDataType.InsertRange(int index, IEnumerable<IDataTypeValue> values) => InsertRange(index, values);

        /// <summary>
        /// Gets the zero-based index of the last occurrence of a value in the <see cref="Array"/>, using the default equality comparer.
        /// </summary>
        /// <param name="value">The value to locate in the <see cref="Array"/>. For reference types, a <c>null</c> reference is permitted.</param>
        /// <returns>The zero-based index of the last occurrence of item within the entire the <see cref="Array"/>, if found; otherwise, -1.</returns>
        public int LastIndexOf(IDataTypeValue value) => values.LastIndexOf(value ?? Null.Instance);

        /// <summary>
        /// Gets the zero-based index of the last occurrence of a value in the <see cref="Array"/> within the range of elements that extends from the first element to the specified index, using the default equality comparer.
        /// </summary>
        /// <param name="value">The value to locate in the <see cref="Array"/>. For reference types, a <c>null</c> reference is permitted.</param>
        /// <param name="index">The zero-based starting index of the backward search.</param>
        /// <returns>The zero-based index of the last occurrence of item within the range of elements in the <see cref="Array"/> that extends from the first element to <paramref name="index"/>, if found; otherwise, -1.</returns>
        public int LastIndexOf(IDataTypeValue value, int index) => values.LastIndexOf(value ?? Null.Instance, index);

        /// <summary>
        /// Gets the zero-based index of the last occurrence of a value in the range of elements in the <see cref="Array"/> that contains the specified number of elements and ends at the specified index, using the default equality comparer.
        /// </summary>
        /// <param name="value">The value to locate in the <see cref="Array"/>. For reference types, a <c>null</c> reference is permitted.</param>
        /// <param name="index">The zero-based starting index of the backward search.</param>
        /// <param name="count">The number of elements in the section to search.</param>
        /// <returns>The zero-based index of the last occurrence of item within the range of elements in the <see cref="Array"/> that contains count number of elements and ends at index, if found; otherwise, -1.</returns>
        public int LastIndexOf(IDataTypeValue value, int index, int count) => values.LastIndexOf(value ?? Null.Instance, index, count);

        /// <summary>
        /// Removes the first instance of the specified value from this <see cref="Array"/>, using the default equality comparer.
        /// </summary>
        /// <param name="value">The value to remove from the <see cref="Array"/>. For reference types, a <c>null</c> reference is permitted.</param>
        /// <returns>A new <see cref="Array"/> of the same type with the first instance of the value removed, including value types if they were not found.</returns>
        public Array Remove(IDataTypeValue value) => new Array(ValueType, values.Remove(value ?? Null.Instance));

        ICollectionDataType ICollectionDataType.Remove(IDataTypeValue value) => Remove(value);

        /// <summary>
        /// Removes all the elements that match the conditions defined by the specified predicate.
        /// </summary>
        /// <param name="match">The <see cref="Predicate{T}"/> delegate that defines the conditions of the elements to remove.</param>
        /// <returns>A new <see cref="Array"/> of the same type with the matched elements removed.</returns>
        public Array RemoveAll(Predicate<IDataTypeValue> match) => new Array(ValueType, values.RemoveAll(match));

        ICollectionDataType ICollectionDataType.RemoveAll(Predicate<IDataTypeValue> match) => RemoveAll(match);

        /// <summary>
        /// Removes the <see cref="Array"/> value at the specified index.
        /// </summary>
        /// <param name="index">The zero-based index of the element to remove.</param>
        /// <returns>A new <see cref="Array"/> of the same type with the value at the given index removed.</returns>
        public Array RemoveAt(int index) => new Array(ValueType, values.RemoveAt(index));

        ICollectionDataType ICollectionDataType.RemoveAt(int index) => RemoveAt(index);

        /// <summary>
        /// Removes the specified range of elements from the <see cref="Array"/>.
        /// </summary>
        /// <param name="index">The zero-based starting index of the range of elements to remove.</param>
        /// <param name="count">The number of elements to remove.</param>
        /// <returns>A new <see cref="Array"/> of the same type with the given range of values removed.</returns>
        public Array RemoveRange(int index, int count) => new Array(ValueType, values.RemoveRange(index, count));

        ICollectionDataType ICollectionDataType.RemoveRange(int index, int count) => RemoveRange(index, count);

        /// <summary>
        /// Sets the value of the element at a specified index. If the value is <c>null</c>, it will be interpreted as <see cref="Null.Instance"/>.
        /// </summary>
        /// <param name="index">The zero-based index of the element to replace.</param>
        /// <param name="value">The value to set the element to. If the value is <c>null</c>, it will be interpreted as <see cref="Null.Instance"/>.</param>
        public Array Set(int index, IDataTypeValue value)
        {
            // The range is checked before the value, so an invalid index is reported even when the
            // value has the wrong type. The message also includes the index.
            if (index < 0 || index >= Count)
            {
                throw new ArgumentOutOfRangeException(nameof(index), $"The specified index must be within the size of the array. Found {index}.");
            }

            // A null value is stored as Null.Instance, as in Add and Insert.
            var usedValue = value ?? Null.Instance;
            if (usedValue.Type != DataType.Null && !usedValue.Type.IsAssignableTo(ValueType))
            {
                throw new ArgumentException($"The new value must be of a type assignable to existing array values ({ValueType}) or {DataType.Null}. Found {usedValue.Type}.", nameof(value));
            }

            return new Array(ValueType, values.SetItem(index, usedValue));
        }

        ICollectionDataType ICollectionDataType.Set(int index, IDataTypeValue value) => Set(index, value);

        /// <summary>
        /// Sets all values in the <see cref="Array"/> using the specified function. If the value is <c>null</c>, it will be interpreted as <see cref="Null.Instance"/>.
        /// </summary>
        /// <param name="newValueFunc">A function taking the index and old value and returning the new value for the index. The value must be the same type as old value or be <see cref="Null.Instance"/></param>
        /// <returns>A new <see cref="Array"/> of the same type with the new values, if different, or the current array if there were no differences.</returns>
        public Array SetAll(Func<int, IDataTypeValue, IDataTypeValue> newValueFunc)
        {
            // The builder starts as a copy of the current values. Only slots whose value changed
            // are written.
            var builder = values.ToBuilder();
            var anyDifferences = false;
            for (var i = 0; i < values.Count; i++)
            {
                var oldValue = values[i];
                // A null result from the callback is mapped to Null.Instance before the type
                // check, so returning null always passes.
                var newValue = newValueFunc(i, oldValue) ?? Null.Instance;
                if (newValue.Type != DataType.Null && !newValue.Type.IsAssignableTo(ValueType))
                {
                    // This is InvalidOperationException rather than ArgumentException, because the
                    // bad value comes from the callback's result and not from an argument. When it
                    // is thrown partway through, nothing is returned and this array is unchanged.
                    // The callback may already have run for the earlier indexes.
                    throw new InvalidOperationException($"The new value must be of a type assignable to existing array values ({ValueType}) or {DataType.Null}. Found {newValue.Type}.");
                }

                // The static object.Equals is used, so values that are equal but are different
                // instances count as unchanged and keep the original reference.
                if (!Equals(oldValue, newValue))
                {
                    builder[i] = newValue;
                    anyDifferences = true;
                }
            }

            // When no element changed, the same instance is returned. A caller can use
            // ReferenceEquals to detect that nothing changed.
            return anyDifferences ? new Array(ValueType, builder.ToImmutable()) : this;
        }

        ICollectionDataType ICollectionDataType.SetAll(Func<int, IDataTypeValue, IDataTypeValue> newValueFunc) => SetAll(newValueFunc);

        #region overloads and implementations

        /// <inheritdoc/>
        public override bool Equals(object obj)
        {
            // Only another Array can be equal. Any other ICollectionDataType with the same
            // elements is not.
            return obj is Array array && Equals(array);
        }

        /// <inheritdoc />
        public bool Equals(Array other)
        {
            if (ReferenceEquals(this, other))
            {
                return true;
            }

            if (other == null)
            {
                return false;
            }

            // Comparing counts first avoids walking both sequences when the lengths differ.
            if (Count != other.Count)
            {
                return false;
            }

            // ValueType is not part of equality. Two arrays with different element types but the
            // same elements compare equal, and so do two empty arrays. Order matters, so [a, b]
            // does not equal [b, a].
            return this.SequenceEqual(other, EqualityComparer<IDataTypeValue>.Default);
        }

        /// <inheritdoc/>
        public override int GetHashCode()
        {
            // The hash depends only on the elements and their order, and ValueType is ignored to
            // match Equals. An empty array always hashes to this seed. Arrays that are equal have
            // equal hashes only if each element's GetHashCode agrees with its Equals.
            var hashCode = -1743958098;
            foreach (var value in values)
            {
                // The multiply runs in the default unchecked context, so overflow wraps instead of
                // throwing. Earlier elements pass through more multiplications, which makes the
                // hash sensitive to order: swapping two elements with different hashes generally
                // changes the result.
                hashCode = (hashCode * -1521134295) + value.GetHashCode();
            }

            return hashCode;
        }

        /// <inheritdoc/>
        public override string ToString()
        {
            // An empty array renders as an empty string, not "[]". A two-element array renders as
            // "[1, 2]", using each element's own ToString.
            if (Count == 0)
            {
                return "";
            }

            // The separator is written before every element except the first, so the output has no
            // trailing ", " before the closing bracket.
            var builder = new System.Text.StringBuilder("[");
            var first = true;
            foreach (var value in values)
            {
                if (first)
                {
                    first = false;
                }
                else
                {
                    builder.Append(", ");
                }

                builder.Append(value.ToString());
            }

            builder.Append(']');
            return builder.ToString();
        }

        /// <summary>
        /// Returns an enumerator that iterates through the <see cref="Array"/>.
        /// </summary>
        /// <returns>An <see cref="IEnumerator{T}"/> for the <see cref="Array"/>.</returns>
        public IEnumerator<IDataTypeValue> GetEnumerator() => values.GetEnumerator();

        /// <inheritdoc/>
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() => GetEnumerator();

        /// <inheritdoc/>
        public void Accept(IDataTypeVisitor visitor)
        {
            // Visit returning false skips both the elements and EndVisit. EndVisit is called only
            // after a Visit that returned true, so a visitor that tracks nesting sees balanced
            // begin and end calls.
            if (visitor.Visit(this))
            {
                foreach (var value in values)
                {
                    // Elements are visited in index order, including Null.Instance slots. A nested
                    // collection recurses through its own Accept, between this array's Visit and
                    // EndVisit.
                    value.Accept(visitor);
                }

                visitor.EndVisit();
            }
        }
        #endregion
    }
}
