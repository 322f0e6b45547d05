using System.Net;

namespace Garvevex.Components.Results
{
    /// <summary>
    /// Represents the result of an HTTP operation with a value.
    /// </summary>
    public class HttpResult<T> : HttpResult
    {
        /// <summary>
        /// Holds default(T) on a failure. It is readable only through Value, which guards it.
        /// </summary>
        private readonly T value;

        /// <summary>
        /// Initializes a new instance of the <see cref="HttpResult{T}"/> class.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <param name="statusCode">The status code.</param>
        /// <param name="isSuccess">
        /// <see langword="true" /> if the operation succeeded, otherwise <see langword="false" />.
        /// </param>
        /// <param name="error">The error, <see langword="null" />, or <see cref="string.Empty"/>.</param>
        /// <param name="details">
        /// Additional details, <see langword="null" />, or an empty array when the operation succeeded.
        /// </param>
        /// <exception cref="ResultException">
        /// If the operation was a success and the status code is not between <c>200</c> and <c>299</c>.
        /// </exception>
        /// <exception cref="ResultException">
        /// If the operation was a failure and the status code is between <c>200</c> and <c>299</c>.
        /// </exception>
        protected internal HttpResult(T value, HttpStatusCode statusCode, bool isSuccess, string error, params string[] details) : base(statusCode, isSuccess, error, details)
        {
            // The value is stored as given, including null, even on a success.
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
                // Reading Value on a failure throws rather than returning the default placeholder,
                // so check IsSuccess first.
                if (!IsSuccess)
                    throw new ResultException(ResultErrors.FailureValueIsInvalid);

                return value;
            }
        }
    }
}
