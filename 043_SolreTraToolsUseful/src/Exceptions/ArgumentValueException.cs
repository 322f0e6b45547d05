using System;
using System.Runtime.Serialization;

namespace SolreTra.Tools.Useful.Exceptions
{
    /// <summary>
    /// An exception that is thrown when arguments to a function or constructor exceed the specifications for what is allowed or acceptable.
    /// </summary>
    /// <typeparam name="T">The type of value this exception takes.</typeparam>
    /// <inheritdoc />
    [Serializable]
    public class ArgumentValueException<T> : Exception
    {
        /// <summary>
        /// The value of the argument caught by this exception.  Note that this may not be serializable, in which case serialization of the exception fails.
        /// </summary>
        public T Value { get; }

        /// <summary>
        /// The name of the parameter that triggered this exception.
        /// </summary>
        public string ParameterName { get; }

        /// <summary>
        /// The constructing function
        /// </summary>
        /// <param name="parameterName">The name of the parameter that triggered this exception.</param>
        /// <param name="value">The value of the argument caught by this exception.</param>
        /// <inheritdoc />
        public ArgumentValueException(string parameterName, T value, string message)
            : base(message)
        {
            // ParameterName may be null, because the constructor does not check it.
            ParameterName = parameterName;
            Value = value;
        }

        /// <summary>
        /// The (de)serializing constructing function.
        /// </summary>
        /// <inheritdoc />
        protected ArgumentValueException(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            // The field names must match those written in GetObjectData; if either side is
            // renamed, deserialization can no longer find the value.
            Value = (T)info.GetValue(nameof(Value), typeof(T));
            ParameterName = info.GetString(nameof(ParameterName));
        }

        /// <inheritdoc />
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            if (info == null)
            {
                throw new ArgumentNullException(nameof(info));
            }

            // Serialization fails here if the value of type T is not serializable.
            info.AddValue(nameof(Value), Value, typeof(T));
            // The base class data is added last, after this class's own fields.
            info.AddValue(nameof(ParameterName), ParameterName, typeof(string));

            base.GetObjectData(info, context);
        }
    }
}
