namespace Garvevex.Components.Results
{
    /// <summary>
    /// Represents the result of an operation with a value.
    /// </summary>
    public class Result<T> : Result
    {
        /// <summary>
        /// Holds default(T) on a failure. Only Value exposes it, and that throws unless IsSuccess.
        /// </summary>
        private readonly T value;

        /// <summary>
        /// Initializes a new instance of the <see cref="Result{T}" /> class.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <param name="isSuccess"><see langword="true" /> if the operation succeeded, otherwise <see langword="false" />.</param>
        /// <param name="error">The error, <see langword="null" />, or <see cref="string.Empty"/>.</param>
        /// <param name="details">
        /// Additional details, <see langword="null" />, or an empty array when the operation succeeded.
        /// </param>
        /// <exception cref="ResultException">If the operation was a success and the error is present.</exception>
        /// <exception cref="ResultException">If the operation was a failure and the error is not present.</exception>
        protected internal Result(T value, bool isSuccess, string error, params string[] details) : base(isSuccess, error, details)
        {
            // Stored as given. Null is allowed on a success.
            this.value = value;
        }

        /// <summary>
        /// Gets the value.
        /// </summary>
        /// <exception cref="ResultException">If the result is a failure.</exception>
        public T Value
        {
            get
            {
                // A failure's value is never returned, so callers must check IsSuccess before
                // reading.
                if (!IsSuccess)
                    throw new ResultException(ResultErrors.FailureValueIsInvalid);

                return value;
            }
        }
    }
}
