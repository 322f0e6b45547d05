using System;
using System.Collections.Generic;

namespace SolreTra.Tools.Useful.Common
{
    /// <summary>
    /// A wrapper class that optionally carries a value.
    /// Optional classes must be defined in function signatures and can contain some information or be declared undefined.
    /// </summary>
    /// <typeparam name="T">The object type for the optional item.</typeparam>
    [Serializable()]
    public class Optional<T> : System.Runtime.Serialization.ISerializable
    {
        /// <summary>
        /// Whether a value is being carried by the object.
        /// </summary>
        public bool IsDefined { get; }

        /// <summary>
        /// The value carried by the object.
        /// </summary>
        public T Value { get; }

        /// <summary>
        /// Constructor private to ensure optional objects are either undefined or defined with a value.
        /// </summary>
        private Optional(T value)
        {
            // A defined Optional may still hold null as its value; IsDefined, not the value, tells
            // it apart from undefined.
            this.IsDefined = true;
            this.Value = value;
        }

        /// <summary>
        /// Value is left at default(T) when not defined.
        /// </summary>
        private Optional()
        {
            this.IsDefined = false;
        }

        /// <summary>
        /// Helps serialize an object containing the Optional class.
        /// </summary>
        /// <param name="info">Holds the serialized object data.</param>
        /// <param name="context">Contains contextual information about the source or destination.</param>
        protected Optional(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {
            this.IsDefined = info.GetBoolean("IsDefined");

            // Value is read only when a defined object was written, matching GetObjectData, which
            // writes it only then.
            if (this.IsDefined)
            {
                this.Value = (T)info.GetValue("Value", typeof(T));
            }
        }

        /// <summary>
        /// Create a defined optional object with a given value.
        /// </summary>
        /// <param name="value">The value carried by the optional object.</param>
        public static Optional<T> Defined(T value)
        {
            return new Optional<T>(value);
        }

        /// <summary>
        /// Create an undefined optional object.
        /// </summary>
        public static Optional<T> NotDefined()
        {
            return new Optional<T>();
        }

        /// <summary>
        /// Create an optional object with the ability to define it at runtime.
        /// </summary>
        /// <param name="defined">Defines the object or leaves it undefined.</param>
        /// <param name="value">The value carried by the optional object when defined.</param>
        /// <returns></returns>
        public static Optional<T> Create(bool defined, T value)
        {
            if (defined)
            {
                return Optional<T>.Defined(value);
            }
            return Optional<T>.NotDefined();
        }

        /// <summary>
        /// Serialize an object containing the Optional class.
        /// </summary>
        /// <param name="info">Holds the serialized object data.</param>
        /// <param name="context">Contains contextual information about the source or destination.</param>
        void System.Runtime.Serialization.ISerializable.GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {
            info.AddValue("IsDefined", this.IsDefined);

            if (this.IsDefined)
            {
                info.AddValue("Value", this.Value, typeof(T));
            }
        }

        /// <summary>
        /// Provides a string representation of this object.
        /// </summary>
        public override string ToString()
        {
            // A defined null prints as "null", kept apart from "undefined".
            return this.IsDefined ? (this.Value?.ToString() ?? "null") : "undefined";
        }

        /// <summary>
        /// Determines if this optional object is equal to another object.
        /// Optional objects can be compared to both optional and base types.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (object.ReferenceEquals(this, obj))
            {
                return true;
            }

            if (obj == null)
            {
                return false;
            }

            // For a type T that is itself an Optional type, this branch is tested first.
            if (obj is Optional<T>)
            {
                Optional<T> other = obj as Optional<T>;
                // Two undefined Optionals are equal whatever default value they hold.
                if (!this.IsDefined && !other.IsDefined)
                {
                    return true;
                }
                if (!this.IsDefined)
                {
                    return false;
                }
                if (!other.IsDefined)
                {
                    return false;
                }
                return object.Equals(this.Value, other.Value);
            }

            // Comparing to a bare T matches only defined objects whose Value equals obj,
            // so an undefined Optional<int> does not equal 0.
            if (obj is T)
            {
                T other = (T)obj;
                return this.IsDefined && object.Equals(this.Value, other);
            }

            return false;
        }

        /// <summary>
        /// Obtain the hash code of the Optional object.
        /// </summary>
        public override int GetHashCode()
        {
            if (!this.IsDefined)
            {
                // Every undefined Optional hashes to 1, consistent with all undefined ones being
                // equal.
                return 1;
            }

            // The default comparer hashes a defined null to 0.
            return EqualityComparer<T>.Default.GetHashCode(this.Value);
        }

        /// <summary>
        /// Convert an object to a defined optional object.
        /// </summary>
        /// <param name="value"></param>
        public static implicit operator Optional<T>(T value)
        {
            return Optional<T>.Defined(value);
        }

        /// <summary>
        /// Convert an object to an undefined optional object.
        /// </summary>
        /// <param name="notDefined"></param>
        public static implicit operator Optional<T>(Optional notDefined)
        {
            return Optional<T>.NotDefined();
        }
    }

    /// <summary>
    /// Class that holds an instance of an undefined optional object.
    /// </summary>
    public class Optional
    {
        /// <summary>
        /// The instance of an undefined optional object. This type can be converted to an undefined optional object of any type.
        /// </summary>
        public static Optional NotDefined { get; } = new Optional();

        /// <summary>
        /// No constructor. Optional.NotDefined is the only possible instance.
        /// </summary>
        private Optional()
        {

        }
    }
}
