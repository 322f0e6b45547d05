using System;
using System.Linq;
using System.Net;

namespace Garvevex.Components.Results
{
    /// <summary>
    /// Represents the result of an HTTP operation.
    /// </summary>
    /// <remarks>Alternatively, results can be thought of as super type of <c>Rop</c> or <c>OneOf</c> result types.</remarks>
    public class HttpResult : Result
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="HttpResult"/> class.
        /// </summary>
        /// <param name="statusCode">The status code.</param>
        /// <param name="isSuccess">
        /// <see langword="true" /> if the operation succeeded, otherwise <see langword="false" />.
        /// </param>
        /// <param name="error">The error, <see langword="null" />, or <see cref="string.Empty"/>.</param>
        /// <param name="details">
        /// Additional details, <see langword="null" />, or an empty array when the operation succeeded.
        /// </param>
        /// <example>
        /// Some examples are <see name="HttpStatusCode.Created"/>, <see name="HttpStatusCode.NotFound"/>.
        /// </example>
        /// <exception cref="ResultException">
        /// If the operation was a success and the status code is not between <c>200</c> and <c>299</c>.
        /// </exception>
        /// <exception cref="ResultException">
        /// If the operation was a failure and the status code is between <c>200</c> and <c>299</c>.
        /// </exception>
        protected HttpResult(HttpStatusCode statusCode, bool isSuccess, string error, params string[] details) : base(isSuccess, error, details)
        {
            // The base constructor has already checked the error, so a missing or unexpected error
            // is reported before any status-code mismatch.
            StatusCode = statusCode;

            int statusCodeValue = (int)StatusCode;

            // Success requires 200 to 299 inclusive. A failure accepts any code outside that
            // range, such as 100, 302 or 404.
            bool isSuccessfulStatusCode = statusCodeValue >= ResultValues.MinimumSuccessHttpStatusCode &&
                statusCodeValue <= ResultValues.MaximumSuccessHttpStatusCode;

            // The code is formatted by enum name. For example, Success(HttpStatusCode.NotFound)
            // throws with the message: Success result has invalid status code "NotFound".
            if (isSuccess && !isSuccessfulStatusCode)
                throw new ResultException(string.Format(ResultErrors.SuccessHasInvalidStatusCodeFormat, StatusCode));

            if (!isSuccess && isSuccessfulStatusCode)
                throw new ResultException(string.Format(ResultErrors.FailureHasInvalidStatusCodeFormat, StatusCode));
        }

        /// <summary>
        /// Gets the status code.
        /// </summary>
        /// <remarks>Values are within the range <c>200</c> to <c>599</c> inclusive.</remarks>
        public HttpStatusCode StatusCode { get; }

        /// <summary>
        /// Returns a failure result.
        /// </summary>
        /// <remarks>When overriding in a derived type, must return a result of the derived type.</remarks>
        /// <param name="statusCode">The status code.</param>
        /// <param name="error">The error.</param>
        /// <param name="details">The optional details.</param>
        /// <returns>HttpResult.</returns>
        public static HttpResult Failure(HttpStatusCode statusCode, string error, params string[] details)
        {
            // The constructor throws ResultException when the error is blank or the status code is
            // within 200 to 299.
            return new HttpResult(statusCode, false, error, details);
        }

        /// <summary>
        /// Returns a failure result.
        /// </summary>
        /// <param name="result">The result.</param>
        /// <param name="details">The optional details.</param>
        /// <returns>HttpResult.</returns>
        /// <exception cref="ResultException">If the result is <see langword="null" />.</exception>
        /// <exception cref="ResultException">If the result is a success.</exception>
        public static HttpResult Failure(HttpResult result, params string[] details)
        {
            if (result is null)
                throw new ResultException(ResultErrors.FailureIsEmpty);

            if (!result.IsFailure)
                throw new ResultException(ResultErrors.FailureIsInvalid);

            // Keeps the original status code. The multi-line Details become one entry and the
            // extra details one more, joined by line breaks. For example, Details "a" plus extra
            // {"b","c"} ends as the lines a, b and c.
            return Failure(result.StatusCode, result.Error, result.Details, string.Join(Environment.NewLine, details ?? new string[0]));
        }

        /// <summary>
        /// Returns a failure result.
        /// </summary>
        /// <remarks>Returns a default value for <see cref="T"/>.</remarks>
        /// <param name="statusCode">The status code.</param>
        /// <param name="error">The error.</param>
        /// <param name="details">The optional details.</param>
        /// <returns>The result value.</returns>
        public static HttpResult<T> Failure<T>(HttpStatusCode statusCode, string error, params string[] details)
        {
            // Value stays default(T) and cannot be read, since Value throws on a failure.
            return new HttpResult<T>(default(T), statusCode, false, error, details);
        }

        /// <summary>
        /// Returns a failure result.
        /// </summary>
        /// <remarks>When overriding in a derived type, must return a value of the derived type.</remarks>
        /// <param name="result">The result.</param>
        /// <param name="details">The optional details.</param>
        /// <returns>HttpResult.</returns>
        /// <exception cref="ResultException">If the result is <see langword="null" />.</exception>
        /// <exception cref="ResultException">If the result is a success.</exception>
        public static HttpResult<T> Failure<T>(HttpResult result, params string[] details)
        {
            if (result is null)
                throw new ResultException(ResultErrors.FailureIsEmpty);

            if (!result.IsFailure)
                throw new ResultException(ResultErrors.FailureIsInvalid);

            // Same as the non-generic form. Only the value type changes, and the new value is
            // default(T).
            return Failure<T>(result.StatusCode, result.Error, result.Details, string.Join(Environment.NewLine, details ?? new string[0]));
        }

        /// <summary>
        /// Returns a failure result.
        /// </summary>
        /// <remarks>When overriding in a derived type, must return a value of the derived type.</remarks>
        /// <param name="result">The result.</param>
        /// <param name="details">The optional details.</param>
        /// <returns>HttpResult.</returns>
        /// <exception cref="ResultException">If the result is <see langword="null" />.</exception>
        /// <exception cref="ResultException">If the result is a success.</exception>
        public static HttpResult<T> Failure<T>(HttpResult<T> result, params string[] details)
        {
            // The cast is needed to reach Failure<T>(HttpResult, ...). Without it the call binds
            // to this method again.
            return Failure<T>((HttpResult)result, details);
        }

        /// <summary>
        /// Returns a failure result.
        /// </summary>
        /// <remarks>When overriding in a derived type, must return a value of the derived type.</remarks>
        /// <param name="result">The result.</param>
        /// <param name="details">The optional details.</param>
        /// <returns>HttpResult.</returns>
        /// <exception cref="ResultException">If the result is <see langword="null" />.</exception>
        /// <exception cref="ResultException">If the result is a success.</exception>
        public static HttpResult<TOut> Failure<TIn, TOut>(HttpResult<TIn> result, params string[] details)
        {
            // TOut cannot be inferred, so callers name both types. The input value is dropped and
            // the status code kept.
            return Failure<TOut>((HttpResult)result, details);
        }

        /// <summary>
        /// Returns a "Bad Request (400)" failure result.
        /// </summary>
        /// <remarks>When overriding in a derived type, must return a result of the derived type.</remarks>
        /// <param name="error">The error.</param>
        /// <param name="details">The optional details.</param>
        /// <returns>HttpResult.</returns>
        public static HttpResult Failure(string error, params string[] details)
        {
            return Failure(HttpStatusCode.BadRequest, error, details);
        }

        /// <summary>
        /// Returns a "Bad Request (400)" failure result.
        /// </summary>
        /// <remarks>When overriding in a derived type, must return a result of the derived type.</remarks>
        /// <param name="result">The result.</param>
        /// <param name="details">The optional details.</param>
        /// <returns>HttpResult.</returns>
        /// <exception cref="ResultException">If the result is <see langword="null" />.</exception>
        public static HttpResult Failure(Result result, params string[] details)
        {
            // A plain Result carries no status code, so the new result is 400; an HttpResult
            // argument binds to the overload above and keeps its code. A success argument is not
            // checked here: its empty error makes the constructor throw FailureDoesNotHaveError.
            return result is null
                ? throw new ResultException(ResultErrors.FailureIsEmpty)
                : Failure(result.Error, result.Details, Environment.NewLine + string.Join(Environment.NewLine, details ?? new string[0]));
        }

        /// <summary>
        /// Returns a "Bad Request (400)" failure result.
        /// </summary>
        /// <remarks>Returns a default value for <see cref="T" />.</remarks>
        /// <param name="error">The error.</param>
        /// <param name="details">The optional details.</param>
        /// <returns>The result value.</returns>
        public static HttpResult<T> Failure<T>(string error, params string[] details)
        {
            return Failure<T>(HttpStatusCode.BadRequest, error, details);
        }

        /// <summary>
        /// Returns a "Bad Request (400)" failure result.
        /// </summary>
        /// <remarks>When overriding in a derived type, must return a result of the derived type.</remarks>
        /// <param name="result">The result.</param>
        /// <param name="details">The optional details.</param>
        /// <returns>HttpResult.</returns>
        /// <exception cref="ResultException">If the result is <see langword="null" />.</exception>
        public static HttpResult<T> Failure<T>(Result result, params string[] details)
        {
            // Same rules as the non-generic form: status 400, and a success argument fails in the
            // constructor with FailureDoesNotHaveError.
            return result is null
                ? throw new ResultException(ResultErrors.FailureIsEmpty)
                : Failure<T>(result.Error, result.Details, Environment.NewLine + string.Join(Environment.NewLine, details ?? new string[0]));
        }

        /// <summary>
        /// Returns a "Bad Request (400)" failure result.
        /// </summary>
        /// <remarks>When overriding in a derived type, must return a value of the derived type.</remarks>
        /// <param name="result">The result.</param>
        /// <param name="details">The optional details.</param>
        /// <returns>HttpResult.</returns>
        /// <exception cref="ResultException">If the result is <see langword="null" />.</exception>
        public static HttpResult<T> Failure<T>(Result<T> result, params string[] details)
        {
            // The cast is needed to reach Failure<T>(Result, ...). Without it this method would
            // call itself.
            return Failure<T>((Result)result, details);
        }

        /// <summary>
        /// Returns a "Bad Request (400)" failure result.
        /// </summary>
        /// <typeparam name="TIn">The type of the in.</typeparam>
        /// <typeparam name="TOut">The type of the out.</typeparam>
        /// <remarks>When overriding in a derived type, must return a value of the derived type.</remarks>
        /// <param name="result">The result.</param>
        /// <param name="details">The optional details.</param>
        /// <returns>HttpResult.</returns>
        /// <exception cref="ResultException">If the result is <see langword="null" />.</exception>
        public static HttpResult<TOut> Failure<TIn, TOut>(Result<TIn> result, params string[] details)
        {
            // The input value is dropped. Only its error and details carry over, under status 400.
            return Failure<TOut>((Result)result, details);
        }

        /// <summary>
        /// Returns a success result.
        /// </summary>
        /// <remarks>
        /// When overriding in a derived type, must return a result of the derived type and its value should not result in a
        /// <see langword="null" /> exception.
        /// </remarks>
        /// <param name="statusCode">The status code.</param>
        /// <returns>HttpResult.</returns>
        public static HttpResult Success(HttpStatusCode statusCode)
        {
            // Throws ResultException for a code outside 200 to 299, e.g.
            // Success(HttpStatusCode.NotFound).
            return new HttpResult(statusCode, true, null);
        }

        /// <summary>
        /// Returns a success result.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <param name="statusCode">The status code.</param>
        /// <returns>The result value.</returns>
        public static HttpResult<T> Success<T>(T value, HttpStatusCode statusCode)
        {
            // Value comes before the status code here, unlike the Failure overloads.
            return new HttpResult<T>(value, statusCode, true, null);
        }

        /// <summary>
        /// Returns a success result.
        /// </summary>
        /// <remarks>
        /// When overriding in a derived type, must return a result of the derived type and its value should not result in a
        /// <see langword="null" /> exception.
        /// </remarks>
        /// <returns>HttpResult.</returns>
        public static HttpResult Success()
        {
            return Success(HttpStatusCode.OK);
        }

        /// <summary>
        /// Returns a success result.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <returns>The result value.</returns>
        public static HttpResult<T> Success<T>(T value)
        {
            return Success(value, HttpStatusCode.OK);
        }
    }
}
