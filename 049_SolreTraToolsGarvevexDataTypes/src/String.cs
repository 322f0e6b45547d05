/*
 * Wraps a .NET string as a typed data value whose text is never null. A null given to the
 * constructor, or to the implicit conversion from string, becomes the empty string. Equality
 * against either another wrapper or a raw string compares the text ordinally, and hashing adds a
 * fixed offset to the text's own hash.
 */
using System;

namespace SolreTra.Tools.Garvevex.DataTypes
{
    /// <summary>
    /// Represents a string value.
    /// </summary>
    public class String : IEquatableDataTypeValue<String>
    {
        /// <summary>
        /// Gets the value which represents an empty string.
        /// </summary>
        public static readonly String Empty = new String(string.Empty);

        /// <summary>
        /// Initializes a new instance of the <see cref="String"/> class.
        /// </summary>
        /// <param name="value"></param>
        public String(string value)
        {
            // Replacing null here means Value is never null, so later members call methods on it
            // without checks; new String(null) equals String.Empty.
            this.Value = value ?? string.Empty;
        }

        /// <summary>
        /// Gets the primitive value.
        /// </summary>
        /// <summary>
        /// Tells whether the value is null or holds no text.
        /// </summary>
        public static bool IsNullOrEmpty(String value) => value is null || value.Value.Length == 0;

        public string Value { get; }

        /// <inheritdoc/>
        public DataType Type => DataType.String;

        /// <inheritdoc/>
        public override bool Equals(object obj)
        {
            // A raw string is compared by its text, so a wrapper of "a" equals (object)"a"; any
            // other object type gives false.
            if (obj is string stringObj)
            {
                return this.Equals(stringObj);
            }
            return obj is String dataString && this.Equals(dataString);
        }

        /// <inheritdoc/>
        public bool Equals(String other)
        {
            // A null wrapper is never equal, not even to a wrapper of empty text.
            return !(other is null) && this.Value.Equals(other.Value);
        }

        /// <inheritdoc />
        public bool Equals(string other)
        {
            // Passing null gives false even for a wrapper of empty text, because the constructor's
            // null mapping does not apply to this argument.
            return this.Value.Equals(other);
        }

        /// <inheritdoc/>
        public override int GetHashCode()
        {
            // The offset is fixed, so wrappers with equal text always hash alike.
            return -1937169414 + this.Value.GetHashCode();
        }

        /// <inheritdoc />
        public override string ToString()
        {
            return this.Value;
        }

        /// <inheritdoc/>
        public static bool operator ==(String left, String right)
        {
            // Two null references count as equal, one null side is unequal, and otherwise the
            // texts are compared ordinally.
            if(ReferenceEquals(left, right))
            {
                return true;
            }
            if (left is null || right is null)
            {
                return false;
            }
            return string.Equals(left.Value, right.Value);
        }

        /// <inheritdoc />
        public static bool operator ==(String left, string right)
        {
            // A null raw string is not treated as empty here, so comparing a wrapper of "" with
            // null gives false.
            if (left is null && right is null)
            {
                return true;
            }

            if (left is null || right is null)
            {
                return false;
            }

            return string.Equals(left.Value, right);
        }

        /// <inheritdoc />
        public static bool operator ==(string left, String right)
        {
            if (left is null && right is null)
            {
                return true;
            }

            if (left is null || right is null)
            {
                return false;
            }

            return string.Equals(left, right.Value);
        }

        /// <inheritdoc/>
        public static bool operator !=(String left, String right)
        {
            return !(left == right);
        }

        /// <inheritdoc />
        public static bool operator !=(String left, string right)
        {
            return !(left == right);
        }

        /// <inheritdoc />
        public static bool operator !=(string left, String right)
        {
            return !(left == right);
        }

        /// <inheritdoc />
        public static implicit operator string(String value)
        {
            return value.Value;
        }

        /// <inheritdoc />
        public static implicit operator String(string value)
        {
            // Null text becomes the empty string through the constructor.
            return new String(value);
        }

        /// <inheritdoc />
        public void Accept(IDataTypeVisitor visitor)
        {
            visitor.Visit(this);
        }
    }
}
