using SolreTra.Tools.Useful.Common;
using System;
using System.Runtime.Serialization;

namespace SolreTra.Tools.Useful.Exceptions
{
    /// <summary>
    /// An exception that is thrown when argument to a function or constructor cannot be accepted.  Note that this means that the value does not receive the argument value exists within the bounds of valid values.
    /// </summary>
    /// <typeparam name="T">The type of value this exception takes.  For instances where an argument could be 0 or greater (non-negative), this would be zero, thus using <see cref="Optional{int}">Optional&lt;int&gt;</see> as <typeparamref name="T">a type parameterization</typeparamref>.</typeparam>
    /// <remarks>This exception supersedes <see cref="System.ArgumentOutOfRangeException"/> for the majority of applications.  It uses the rich types of this namespace to provide as much information as possible for what cause the exception to be thrown.  There is no need to replace every use of <see cref="System.ArgumentOutOfRangeException"/> in all cases, as that exception type is still safe and effective to use within the context of the .NET framework.</remarks>
    /// <inheritdoc />
    [Serializable]
    public class ArgumentValueOutOfRangeException<T> : Exception
    {
        /// <summary>
        /// An optional value (not defined for certain applications like the parameterization is upper or lower unbounded) which indicates
        /// which range boundary was exceeded by this exception.  A value of lower or upper indicates that the value exceeded that lower
        /// or upper bound of the allowable range.  If undefined, the bounds were not defined or this exception was constructed in a way that
        /// could not identify the boundary this exception was associated with.
        /// </summary>
        public Optional<ViolatedBoundary> ViolatedRangeBoundary { get; }

        /// <summary>
        /// An optional value which represents the upper limit of the valid range, if applicable and defined.
        /// </summary>
        public Optional<T> UpperLimit { get; }

        /// <summary>
        /// An optional value which represents the lower limit of the valid range, if applicable and defined.
        /// </summary>
        public Optional<T> LowerLimit { get; }

        /// <summary>
        /// The value of the argument caught by this exception.  Note that this may not be serializable, in which case serialization of the exception fails.
        /// </summary>
        public T Value { get; }

        /// <summary>
        /// The name of the parameter that triggered this exception.
        /// </summary>
        public string ParameterName { get; }

        #region Constructors

        /// <summary>
        /// The constructing function
        /// </summary>
        /// <param name="parameterName">The name of the parameter that triggered this exception.</param>
        /// <param name="value">The value of the argument caught by this exception.</param>
        /// <param name="violatedBoundary"><see cref="ViolatedRangeBoundary"/></param>
        /// <param name="lowerLimit"><see cref="LowerLimit"/></param>
        /// <param name="upperLimit"><see cref="UpperLimit"/></param>
        /// <inheritdoc />
        public ArgumentValueOutOfRangeException(string parameterName, T value, Optional<ViolatedBoundary> violatedBoundary = null, Optional<T> lowerLimit = null, Optional<T> upperLimit = null, string message = null)
            : base(message)
        {
            // No check is made that the limits agree with violatedBoundary or with value; the
            // caller supplies all of them as they are.
            ParameterName = parameterName;
            Value = value;
            ViolatedRangeBoundary = violatedBoundary;
            UpperLimit = upperLimit;
            LowerLimit = lowerLimit;
        }

        #endregion // Constructors

        #region Serialization
        
        /// <inheritdoc />
        protected ArgumentValueOutOfRangeException(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            // Each key must match the nameof used in GetObjectData, and the types must agree as
            // well, since Optional<T> is cast directly.
            ViolatedRangeBoundary = (Optional<ViolatedBoundary>)info.GetValue(nameof(ViolatedRangeBoundary), typeof(Optional<ViolatedBoundary>));
            UpperLimit = (Optional<T>)info.GetValue(nameof(UpperLimit), typeof(Optional<T>));
            LowerLimit = (Optional<T>)info.GetValue(nameof(LowerLimit), typeof(Optional<T>));
            Value = (T)info.GetValue(nameof(Value), typeof(T));
            ParameterName = (string)info.GetValue(nameof(ParameterName), typeof(string));
        }

        /// <inheritdoc />
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            if (info == null)
            {
                throw new ArgumentNullException(nameof(info));
            }

            // Serialization fails here if the value of type T is not serializable.
            info.AddValue(nameof(ViolatedRangeBoundary), ViolatedRangeBoundary, typeof(Optional<ViolatedBoundary>));
            // Optional<T> wraps T, so a non-serializable T fails at the limits as well as at
            // Value.
            info.AddValue(nameof(UpperLimit), UpperLimit, typeof(Optional<T>));
            info.AddValue(nameof(LowerLimit), LowerLimit, typeof(Optional<T>));
            info.AddValue(nameof(Value), Value, typeof(T));
            info.AddValue(nameof(ParameterName), ParameterName, typeof(string));

            base.GetObjectData(info, context);
        }

        #endregion // Serialization
    }
}
