namespace SolreTra.Tools.Garvevex.DeviceMessaging
{
    using System;
    using System.Collections.Generic;

    /// <summary>
    /// A container that holds the result of a network operation which might fail, whose return type might not be strictly a C# object, or both
    /// </summary>
    /// <remarks>
    /// To avoid large tuples but still support these properties, the format wraps this as a .Net <see cref="System.Nullable"/> but with
    /// optional error codes for failure.
    /// </remarks>
    /// <typeparam name="T">The type of data returned by a successful operation.</typeparam>
    public class DataWrapper<T>
    {
        /// <summary>
        /// The result of the operation, if the operation succeeded.
        /// </summary>
        public T Value { 
            get
            {
                // A success value is returned even when it is default(T) or null.
                if (this._HasValue) return this._Value;
                // The callback takes priority over a stored exception, and a new exception is
                // built on each access.
                if (this.OnValueAccess != null) throw this.OnValueAccess();
                // The stored exception becomes the inner exception rather than being rethrown, so
                // its own stack trace stays intact.
                if (this.DataException != null) throw new InvalidOperationException("No value is available", this.DataException);
                throw new InvalidOperationException("No value is available");
            }
        }

        private readonly T _Value;

        /// <summary>
        /// Whether the operation succeeded.
        /// </summary>
        public bool HasValue { get => this._HasValue; }

        private readonly bool _HasValue;

        /// <summary>
        /// The error code that indicates what went wrong, if it is available.
        /// </summary>
        public uint? ErrorCode { get; private set; }

        /// <summary>
        /// If the data access failed because of a local .NET exception (such as being provided bad data that could not be handled), that exception.
        /// </summary>
        public Exception DataException { get; private set; }

        /// <summary>
        /// If available, a callback to generate an exception on value access rather than in advance
        /// </summary>
        private Func<Exception> OnValueAccess;
        
        /// <summary>
        /// The constructor for a success case
        /// </summary>
        /// <param name="value">The value to store.</param>
        public DataWrapper(T value)
        {
            this._Value = value;
            // Only the success constructor sets this flag; every other constructor leaves the
            // wrapper failed.
            this._HasValue = true;
        }

        /// <summary>
        /// The constructor for a failure case.
        /// </summary>
        /// <param name="errorCode">The error code the failure resulted in</param>
        /// <param name="onValueAccess">If available, a callback to generate an exception on value access rather than in advance</param>
        public DataWrapper(uint errorCode, Func<Exception> onValueAccess = null)
        {
            // Kept at default so Equals and GetHashCode treat all failed wrappers alike on the
            // value.
            this._Value = default(T);
            this.ErrorCode = errorCode;
            this.OnValueAccess = onValueAccess;
        }

        /// <summary>
        /// The constructor for a local failure such as attempting to convert bad data.
        /// </summary>
        /// <param name="ex">The exception signaling what went wrong</param>
        /// <param name="onValueAccess">If available, a callback to generate an exception on value access rather than in advance</param>
        public DataWrapper(Exception ex, Func<Exception> onValueAccess = null)
        {
            this._Value = default(T);
            this.DataException = ex;
            this.OnValueAccess = onValueAccess;
        }

        /// <summary>
        /// The constructor for an empty failure, filled in by <see cref="RewrapError{T2}"/>.
        /// </summary>
        private DataWrapper()
        {
            // Fields are copied in by RewrapError through an object initializer, which is why the
            // setters are private but not read-only.
            this._Value = default(T);
        }

        /// <summary>
        /// Convert a failed wrapper to have a different type, for passing though many layers of indirection.
        /// </summary>
        /// <typeparam name="T2">The new type the failed wrapper should have</typeparam>
        /// <returns>A new type-converted wrapper</returns>
        public DataWrapper<T2> RewrapError<T2>()
        {
            // Only failures can be rewrapped, since a value of T cannot become a T2.
            if (HasValue) throw new InvalidOperationException("This wrapper has no failure");
            // Error code, exception and callback carry over unchanged, so the failure reads the
            // same at every layer.
            return new DataWrapper<T2>()
            {
                DataException = this.DataException,
                OnValueAccess = this.OnValueAccess,
                ErrorCode = this.ErrorCode,
            };
        }

        public override string ToString()
        {
            if (_HasValue)
            {
                return this.Value == null ? string.Empty : this.Value.ToString();
            }
            // An error code is shown ahead of any exception, for example "<err:432>".
            if (this.ErrorCode != null)
            {
                return string.Format("<err:{0}>", this.ErrorCode);
            }

            if (this.DataException != null)
            {
                return string.Format("<{0}>", this.DataException.GetType());
            }

            // A failure with neither code nor exception, as only the private constructor can make.
            return "<>";


        }

        public override bool Equals(object obj)
        {
            if (!(obj is DataWrapper<T> other)) return false;
            // Exceptions compare by reference, so two wrappers around separately thrown but
            // identical errors are unequal; the callback is not compared.
            return this._HasValue == other._HasValue &&
                   this.ErrorCode == other.ErrorCode &&
                   EqualityComparer<Exception>.Default.Equals(this.DataException, other.DataException) &&
                   EqualityComparer<T>.Default.Equals(this._Value, other._Value);
        }

        public override int GetHashCode()
        {
            var hashCode = -40966545;
            hashCode = hashCode * -1521134295 + this.ErrorCode.GetHashCode();
            hashCode = hashCode * -1521134295 + EqualityComparer<Exception>.Default.GetHashCode(this.DataException);
            hashCode = hashCode * -1521134295 + EqualityComparer<bool>.Default.GetHashCode(this._HasValue);
            hashCode = hashCode * -1521134295 + EqualityComparer<T>.Default.GetHashCode(this._Value);
            return hashCode;
        }
    }
}
