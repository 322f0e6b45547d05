using System;

namespace SolreTra.Garvevex.BACnet
{
    /// <summary>
    /// Represents an optional value.
    /// </summary>
    public struct OptionalElement<T> : IEquatable<OptionalElement<T>>
    {
        private const String MissingString = "_missing_";
        /// <summary>
        /// Equal to default(OptionalElement&lt;T&gt;), since hasValue is false in both.
        /// </summary>
        static public readonly OptionalElement<T> Missing = new OptionalElement<T>();

        private readonly T value;
        private readonly bool hasValue;

        /// <summary>
        /// Initialize the OptionalElement with a value.
        /// </summary>
        /// <param name="value">The element value.</param>
        public OptionalElement(T value)
        {
            // Null is rejected, so Missing is the only way to express absence. For a Nullable T,
            // an empty value counts as null here.
            if (object.Equals(value, null)) throw new ArgumentNullException("value");
            this.value = value;
            hasValue = true;
        }

        /// <summary>
        /// The implicit cast operator
        /// </summary>
        public static implicit operator OptionalElement<T>(T value)
        {
            // OptionalElementReader casts decoder results through this operator, so a decoder that
            // returns null fails here.
            if (object.Equals(value, null)) throw new InvalidCastException("The implicit operator for OptionalElement<T> does not accept null values. Use the Missing value to represent a missing value rather than null.");
            return new OptionalElement<T>(value);
        }

        /// <summary>
        /// Gets a value indicating whether reference value is missing.
        /// </summary>
        public bool HasValue => hasValue;

        /// <summary>
        /// Gets the value of reference.
        /// </summary>
        public T Value
        {
            get
            {
                if (!hasValue) throw new InvalidOperationException("This instance does not have a value");
                return value;
            }
        }

        /// <summary>
        /// Gets the value of reference, returning the default value of the type if missing.
        /// </summary>
        public T ValueOrDefault => value;

        /// <summary>
        /// Returns the value of this element or a return value.
        /// </summary>
        /// <param name="defaultValue">Reference to return if this instance is missing.</param>
        public T GetValueOrDefault(T defaultValue)
        {
            return hasValue ? value : defaultValue;
        }

        #region System.Object support

        /// <summary>
        /// Determines whether optional reference has the same boolean flag
        /// and same reference as this instance.
        /// </summary>
        public bool Equals(OptionalElement<T> other)
        {
            // Two missing elements are equal whatever they hold. A present value is compared with
            // T.Equals.
            if (!hasValue) return !other.hasValue;

            return other.hasValue && value.Equals(other.value);
        }

        /// <summary>
        /// Determines whether the given object is an optional reference
        /// and has the same boolean flag and same reference as this instance.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (obj == null || !(obj is OptionalElement<T>)) return false;
            return Equals((OptionalElement<T>)obj);
        }

        /// <summary>
        /// Returns the hash code for this optional reference.
        /// </summary>
        public override int GetHashCode()
        {
            // A missing element hashes to 0, consistent with all missing elements being equal.
            return hasValue ? value.GetHashCode() : 0;
        }

        /// <summary>
        /// Gets a string that represents this instance.
        /// </summary>
        public override string ToString()
        {
            // A missing element prints as "_missing_".
            return hasValue ? value.ToString() : MissingString;
        }
        #endregion

        #region Static comparison methods

        /// <summary>
        /// Determines whether the given optional references are equal.
        /// The references are equal if the LHS object is equal to the
        /// RHS object and both optionals have the same availability flags.
        /// </summary>
        public static bool Equals(OptionalElement<T> lhs, OptionalElement<T> rhs)
        {
            return lhs.Equals(rhs);
        }

        /// <summary>
        /// Gets a value indicating whether the given optional references
        /// are equal. The references are equal if the LHS object is equal
        /// to the RHS object and both optionals have the same availability
        /// flags.
        /// </summary>
        public static bool operator ==(OptionalElement<T> lhs, OptionalElement<T> rhs)
        {
            return lhs.Equals(rhs);
        }

        /// <summary>
        /// Gets a value indicating whether the given optional references
        /// are not equal. The references are not equal if the LHS object
        /// is not equal to the RHS object, or either optional has a different
        /// availability flag.
        /// </summary>
        public static bool operator !=(OptionalElement<T> lhs, OptionalElement<T> rhs)
        {
            return !lhs.Equals(rhs);
        }
        #endregion
    }
}
