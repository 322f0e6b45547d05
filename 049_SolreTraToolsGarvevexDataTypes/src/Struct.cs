using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Linq;
using System.Text;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.DataTypes
{
    /// <summary>
    /// Represents a struct value, which is a group of nested values.
    /// </summary>
    public class Struct : IEquatableDataTypeValue<Struct>, IEnumerable<IDataTypeValue>
    {
        /// <summary>
        /// This list never holds a null entry: the public constructors, Set and SetAll store
        /// Null.Instance in place of null, so ToString, GetHashCode and Accept call members on each
        /// element without checks.
        /// </summary>
        private readonly ImmutableList<IDataTypeValue> elements;

        /// <summary>
        /// Initializes a new instance of the <see cref="Struct"/> class.
        /// </summary>
        /// <param name="size">The number of elements in the Struct.</param>
        public Struct(int size)
        {
            // Each slot starts as Null.Instance. A size of 0 gives an empty Struct, and a negative
            // size throws ArgumentOutOfRangeException from Enumerable.Repeat.
            this.elements = ImmutableList.Create(Enumerable.Repeat<IDataTypeValue>(Null.Instance, size).ToArray());
        }

        /// <summary>
        /// Initilizes a new instance of the <see cref="Struct"/> class.
        /// </summary>
        /// <param name="elements">The elements for the list.</param>
        public Struct(IEnumerable<IDataTypeValue> elements)
        {
            // The sequence is copied once into the immutable list, so later changes to the
            // caller's collection do not show here. A null sequence throws ArgumentNullException.
            this.elements = elements.Select(e => e ?? Null.Instance).ToImmutableList();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Struct"/> class from the given elements.
        /// </summary>
        public Struct(params IDataTypeValue[] elements)
            : this((IEnumerable<IDataTypeValue>)elements)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Struct"/> class with an existing <see cref="ImmutableList{T}"/> collection.
        /// This is not validated so do not provide a list that contains null elements.
        /// </summary>
        /// <param name="source">The immutable list for which to use the values of.</param>
        private Struct(ImmutableList<IDataTypeValue> source)
        {
            // The list is shared without copying, which only works because ImmutableList cannot
            // change. This path skips the null replacement, so callers must not pass nulls.
            this.elements = source;
        }

        /// <inheritdoc />
        public DataType Type => DataType.Struct;

        /// <summary>
        /// Gets the number of elements in the <see cref="Struct"/>.
        /// </summary>
        public int Count => this.elements.Count;

        /// <summary>
        /// Gets the element at the specified index.
        /// </summary>
        /// <param name="index">The index of the element to retreive.</param>
        public IDataTypeValue this[int index] => this.elements[index];

        /// <summary>
        /// Check to see if the specified element exists in the <see cref="Struct"/>.
        /// </summary>
        /// <param name="element">The element to check for.</param>
        public bool Contains(IDataTypeValue element)
        {
            // Null is searched as Null.Instance to match how nulls are stored, so Contains(null)
            // is true for a slot that was given null.
            return this.elements.Contains(element ?? Null.Instance);
        }

        /// <summary>
        /// Check to see if the specified element exists in the <see cref="Struct"/>.
        /// </summary>
        /// <param name="match">A predicate that defines the conditions of the element to search for.</param>
        public bool Exists(Predicate<IDataTypeValue> match)
        {
            return this.elements.Exists(match);
        }

        /// <summary>
        /// Searches for an element that matches the conditions defined by the specified predicate, and returns the first occurrence within the entire <see cref="Struct"/>.
        /// </summary>
        /// <param name="match">A predicate that defines the conditions of the element to search for.</param>
        public IDataTypeValue Find(Predicate<IDataTypeValue> match)
        {
            // Returns null when nothing matches, even though no stored element is ever null.
            return this.elements.Find(match);
        }

        /// <summary>
        /// Retrieves all the elements that match the conditions defined by the specified predicate.
        /// </summary>
        /// <param name="match">A predicate that defines the conditions of the element to search for.</param>
        public IEnumerable<IDataTypeValue> FindAll(Predicate<IDataTypeValue> match)
        {
            return this.elements.FindAll(match);
        }

        /// <summary>
        /// Searches for an element that matches the conditions defined by the specified predicate, and returns the zero-based index of the first occurrence within the entire <see cref="Struct"/>.
        /// </summary>
        /// <param name="match">A predicate that defines the conditions of the element to search for.</param>
        public int FindIndex(Predicate<IDataTypeValue> match)
        {
            // Returns -1 when nothing matches.
            return this.elements.FindIndex(match);
        }

        /// <summary>
        /// Searches for an element that matches the conditions defined by the specified predicate, and returns the zero-based index of the first occurrence within the range of elements in the <see cref="Struct"/> that extends from the specified index to the last element.
        /// </summary>
        /// <param name="startIndex">The zero-based starting index of the search.</param>
        /// <param name="match">A predicate that defines the conditions of the element to search for.</param>
        public int FindIndex(int startIndex, Predicate<IDataTypeValue> match)
        {
            return this.elements.FindIndex(startIndex, match);
        }

        /// <summary>
        /// Searches for an element that matches the conditions defined by the specified predicate, and returns the zero-based index of the first occurrence within the range of elements in the <see cref="Struct"/> that starts at the specified index and contains the specified number of elements.
        /// </summary>
        /// <param name="startIndex">The zero-based starting index of the search.</param>
        /// <param name="count">The number of elements in the section to search.</param>
        /// <param name="match">A predicate that defines the conditions of the element to search for.</param>
        public int FindIndex(int startIndex, int count, Predicate<IDataTypeValue> match)
        {
            return this.elements.FindIndex(startIndex, count, match);
        }

        /// <summary>
        /// Searches for an element that matches the conditions defined by the specified predicate, and returns the last occurrence within the entire <see cref="Struct"/>.
        /// </summary>
        /// <param name="match">A predicate that defines the conditions of the element to search for.</param>
        public IDataTypeValue FindLast(Predicate<IDataTypeValue> match)
        {
            // Returns null when nothing matches, even though no stored element is ever null.
            return this.elements.FindLast(match);
        }

        /// <summary>
        /// Searches for an element that matches the conditions defined by the specified predicate, and returns the zero-based index of the last occurrence within the entire <see cref="Struct"/>.
        /// </summary>
        /// <param name="match">A predicate that defines the conditions of the element to search for.</param>
        public int FindLastIndex(Predicate<IDataTypeValue> match)
        {
            return this.elements.FindLastIndex(match);
        }

        /// <summary>
        /// Searches for an element that matches the conditions defined by the specified predicate, and returns the zero-based index of the last occurrence within the range of elements in the <see cref="Struct"/> that extends from the first element to the specified index.
        /// </summary>
        /// <param name="startIndex">The zero-based starting index of the backward search.</param>
        /// <param name="match">A predicate that defines the conditions of the element to search for.</param>
        public int FindLastIndex(int startIndex, Predicate<IDataTypeValue> match)
        {
            // Searches backward from startIndex down to index 0.
            return this.elements.FindLastIndex(startIndex, match);
        }

        /// <summary>
        /// Searches for an element that matches the conditions defined by the specified predicate, and returns the zero-based index of the last occurrence within the range of elements in the <see cref="Struct"/> that contains the specified number of elements.
        /// </summary>
        /// <param name="startIndex">The zero-based starting index of the backward search.</param>
        /// <param name="count">The number of elements in the section to search.</param>
        /// <param name="match">A predicate that defines the conditions of the element to search for.</param>
        public int FindLastIndex(int startIndex, int count, Predicate<IDataTypeValue> match)
        {
            return this.elements.FindLastIndex(startIndex, count, match);
        }

        /// <summary>
        /// Retrieves a range of element from the <see cref="Struct"/>.
        /// </summary>
        /// <param name="index">The zero-based index at which the range starts.</param>
        /// <param name="count">The number of elements in the range.</param>
        public IEnumerable<IDataTypeValue> GetRange(int index, int count)
        {
            // The result is an immutable list, so callers cannot alter this Struct through it.
            return this.elements.GetRange(index, count);
        }

        /// <summary>
        /// Searches for the specified object and returns the zero-based index of the first occurrence within the entire <see cref="Struct"/>.
        /// </summary>
        /// <param name="value">The object to locate in the <see cref="Struct"/>.</param>
        public int IndexOf(IDataTypeValue value)
        {
            // Null maps to Null.Instance, as in Contains. Returns -1 when the value is absent.
            return this.elements.IndexOf(value ?? Null.Instance);
        }

        /// <summary>
        /// Searches for the specified object and returns the zero-based index of the first occurrence within the range of elements in the <see cref="Struct"/> that extends from the specified index to the last element.
        /// </summary>
        /// <param name="value">The object to locate in the <see cref="Struct"/>.</param>
        /// <param name="index">The zero-based starting index of the search.</param>
        public int IndexOf(IDataTypeValue value, int index)
        {
            return this.elements.IndexOf(value ?? Null.Instance, index);
        }

        /// <summary>
        /// Searches for the specified object and returns the zero-based index of the first occurrence within the range of elements in the <see cref="Struct"/> that starts at the specified index and contains the specified number of elements.
        /// </summary>
        /// <param name="value">The object to locate in the <see cref="Struct"/>.</param>
        /// <param name="index">The zero-based starting index of the search.</param>
        /// <param name="count">The number of elements in the section to search.</param>
        public int IndexOf(IDataTypeValue value, int index, int count)
        {
            return this.elements.IndexOf(value ?? Null.Instance, index, count);
        }

        /// <summary>
        /// Searches for the specified object and returns the zero-based index of the last occurrence within the entire <see cref="Struct"/>.
        /// </summary>
        /// <param name="value">The object to locate in the <see cref="Struct"/>.</param>
        public int LastIndexOf(IDataTypeValue value)
        {
            return this.elements.LastIndexOf(value ?? Null.Instance);
        }

        /// <summary>
        /// Searches for the specified object and returns the zero-based index of the last occurrence within the range of elements in the <see cref="Struct"/> that extends from the first element to the specified index.
        /// </summary>
        /// <param name="value">The object to locate in the <see cref="Struct"/>.</param>
        /// <param name="index">The zero-based starting index of the search.</param>
        public int LastIndexOf(IDataTypeValue value, int index)
        {
            return this.elements.LastIndexOf(value ?? Null.Instance, index);
        }

        /// <summary>
        /// Searches for the specified object and returns the zero-based index of the last occurrence within the range of elements in the <see cref="Struct"/> that contains the specified number of elements.
        /// </summary>
        /// <param name="value">The object to locate in the <see cref="Struct"/>.</param>
        /// <param name="index">The zero-based starting index of the search.</param>
        /// <param name="count">The number of elements in the section to search.</param>
        public int LastIndexOf(IDataTypeValue value, int index, int count)
        {
            return this.elements.LastIndexOf(value ?? Null.Instance, index, count);
        }

        /// <summary>
        /// Replaces the element at the specified index.
        /// </summary>
        /// <param name="index">The zero-based index of the element to replace.</param>
        /// <param name="element">The new value for the element.</param>
        /// <exception cref="ArgumentOutOfRangeException"><paramref name="index"/> is out of range for the structure.</exception>
        public Struct Set(int index, IDataTypeValue element)
        {
            // Only existing slots can be replaced, e.g. a Struct with Count 3 accepts indexes 0 to
            // 2, and the message reports the rejected index.
            if (index < 0 || index >= this.elements.Count)
            {
                throw new ArgumentOutOfRangeException(nameof(index), $"The specified index must be within the size of the struct. Found {index}.");
            }
            // Returns a new Struct and leaves this instance unchanged. A null element is stored as
            // Null.Instance.
            return new Struct(this.elements.SetItem(index, element ?? Null.Instance));
        }

        /// <summary>
        /// Creates a new <see cref="Struct"/> where each element is potentially a new value based on the <paramref name="newValueFunc"/> function.
        /// </summary>
        /// <param name="newValueFunc">A function which generates a new value for the element. It is passed the index of the element and the original value.</param>
        public Struct SetAll(Func<int, IDataTypeValue, IDataTypeValue> newValueFunc)
        {
            // The builder is only written to when a value differs, so unchanged slots keep their
            // original instances.
            var builder = this.elements.ToBuilder();
            var hasChanges = false;
            for (var index = 0; index < this.elements.Count; index++)
            {
                var originalValue = this.elements[index];
                // A null result is stored as Null.Instance to keep the no-null rule.
                var newValue = newValueFunc.Invoke(index, originalValue) ?? Null.Instance;
                // The static object.Equals uses the element's own Equals override, so a
                // replacement that is equal by value counts as no change and is not written.
                if (!Equals(originalValue, newValue))
                {
                    builder[index] = newValue;
                    hasChanges = true;
                }
            }
            if (!hasChanges)
            {
                // When nothing changed, the same instance is returned, so callers can use
                // ReferenceEquals to detect a no-op.
                return this;
            }
            return new Struct(builder.ToImmutableList());
        }

        /// <inheritdoc />
        public IEnumerator<IDataTypeValue> GetEnumerator()
        {
            return this.elements.GetEnumerator();
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        /// <inheritdoc />
        public override string ToString()
        {
            // This branch returns "" rather than "[]". Otherwise the elements are comma-separated
            // inside brackets, e.g. "[1, 2]".
            if (this.elements.None())
            {
                return "";
            }

            var result = new StringBuilder("[");
            bool firstLoop = true;
            foreach (var element in this.elements)
            {
                if (firstLoop)
                {
                    firstLoop = false;
                }
                else
                {
                    result.Append(", ");
                }
                // A nested Struct renders through this same method, e.g. "[1, [2, 3]]".
                result.Append(element.ToString());
            }
            result.Append(']');
            return result.ToString();
        }

        /// <inheritdoc />
        public override int GetHashCode()
        {
            // The hash depends on element order and wraps on overflow in the default unchecked
            // context. It uses the same elements Equals compares, so equal Structs hash alike.
            // With no elements the result is the seed 1268674197.
            var hashCode = 1268674197;
            foreach (var element in this.elements)
            {
                hashCode = hashCode * -1521134295 + element.GetHashCode();
            }
            return hashCode;
        }

        /// <inheritdoc />
        public override bool Equals(object obj)
        {
            return obj is Struct dataStruct && this.Equals(dataStruct);
        }

        /// <inheritdoc />
        public bool Equals(Struct other)
        {
            if (ReferenceEquals(this, other))
            {
                return true;
            }

            if (other is null)
            {
                return false;
            }

            // The count check is a shortcut. SequenceEqual then compares pairs in order using each
            // element's Equals, so [1, 2] and [2, 1] are not equal.
            return this.elements.Count != other.elements.Count
                ? false
                : this.elements.SequenceEqual(other.elements);
        }
        
        /// <inheritdoc />
        public static bool operator ==(Struct a, Struct b)
        {
            if (ReferenceEquals(a, b))
            {
                return true;
            }

            if (a is null || b is null)
            {
                return false;
            }

            // This repeats the Equals logic, and the two must stay in step for == and Equals to
            // agree.
            return a.elements.Count != b.elements.Count
                ? false
                : a.elements.SequenceEqual(b.elements);
        }

        /// <inheritdoc />
        public static bool operator !=(Struct a, Struct b)
        {
            return !(a == b);
        }

        /// <inheritdoc />
        public void Accept(IDataTypeVisitor visitor)
        {
            // When Visit returns false, the children are skipped and EndVisit is not called, so
            // every EndVisit pairs with a Visit that returned true.
            if (visitor.Visit(this))
            {
                // Visitor is set to visit this node, so visit all the sub-elements.
                foreach (var element in this.elements)
                {
                    element.Accept(visitor);
                }
                // EndVisit runs after all nested elements, including the Visit and EndVisit pairs
                // of nested Structs, so the visitor sees properly nested begin and end calls.
                visitor.EndVisit();
            }
        }
    }
}
