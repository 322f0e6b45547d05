using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace Garvevex.Components.Results
{
    /// <summary>
    /// Represents the result of an operation.
    /// </summary>
    /// <remarks>Alternatively, results can be thought of as super type of <c>Rop</c> or <c>OneOf</c> result types.</remarks>
    public class Result
    {
        /// <summary>
        /// The only mutable state: AddDetails can keep appending after construction. Each entry
        /// ends with Environment.NewLine.
        /// </summary>
        private readonly StringBuilder diagnostics = new StringBuilder();

        /// <summary>
        /// Initializes a new instance of the <see cref="Result"/> class.
        /// </summary>
        /// <param name="isSuccess"><see langword="true" /> if the operation succeeded, otherwise <see langword="false" />.</param>
        /// <param name="error">The error, <see langword="null" />, or <see cref="string.Empty"/>.</param>
        /// <param name="details">
        /// Additional details, <see langword="null" />, or an empty array when the operation succeeded.
        /// </param>
        /// <exception cref="ResultException">If the operation was a success and the error is present.</exception>
        /// <exception cref="ResultException">If the operation was a failure and the error is not present.</exception>
        protected Result(bool isSuccess, string error, params string[] details)
        {
            IsSuccess = isSuccess;
            // Error is trimmed, so a whitespace-only error counts as absent and Failure("  ")
            // throws FailureDoesNotHaveError.
            Error = (error ?? string.Empty).Trim();

            if (IsSuccess && Error.Length > 0)
                throw new ResultException(ResultErrors.SuccessHasError);

            if (!IsSuccess && Error.Length == 0)
                throw new ResultException(ResultErrors.FailureDoesNotHaveError);

            // IsFailure is always the opposite of IsSuccess.
            IsFailure = !IsSuccess;

            // Must run after IsSuccess is set. AddDetails ignores details on a success, so a
            // success result always has empty Details.
            AddDetails(details);
        }

        /// <summary>
        /// Gets a value indicating whether the operation was a success.
        /// </summary>
        /// <value><see langword="true" /> if it was a success, otherwise <see langword="false" />.</value>
        public bool IsSuccess { get; }

        /// <summary>
        /// Gets a value indicating whether the operation was a failure.
        /// </summary>
        /// <value><see langword="true" /> if it was a failure, otherwise <see langword="false" />.</value>
        public bool IsFailure { get; }

        /// <summary>
        /// Gets the error.
        /// </summary>
        /// <remarks>
        /// Should not be <see langword="null" /> or <see cref="string.Empty" /> when <see cref="IsFailure" /> is
        /// <see langword="true" />.
        /// </remarks>
        public string Error { get; }

        /// <summary>
        /// Gets the details.
        /// </summary>
        /// <remarks>
        /// Contains a list of detail messages, otherwise an empty string when <see cref="IsSuccess" /> is <see langword="true" />.
        /// </remarks>
        public string Details => diagnostics.ToString();

        /// <summary>
        /// Adds the details.
        /// </summary>
        /// <remarks>The details will not be added to the extant details when <see cref="IsFailure" /> is <see langword="false" />.</remarks>
        /// <param name="details">
        /// Additional details, <see langword="null" />, or an empty array when the operation succeeded.
        /// </param>
        public void AddDetails(params string[] details)
        {
            // Details on a success are dropped silently rather than rejected.
            if (IsSuccess)
                return;

            // Null arrays, null items and blank items are skipped and the rest trimmed. For
            // example, {" a ", null, "", "b"} gives the lines "a" and "b". An item with embedded
            // line breaks is appended as one entry.
            var detailLines = details?.Select(d => (d ?? string.Empty).Trim()).Where(d => d.Length > 0) ?? new List<string>(0);

            foreach (string detailsLine in detailLines)
            {
                diagnostics.AppendLine(detailsLine);
            }
        }

        /// <summary>
        /// Returns a failure result.
        /// </summary>
        /// <remarks>When overriding in a derived type, must return a result of the derived type.</remarks>
        /// <param name="error">The error.</param>
        /// <param name="details">The optional details.</param>
        /// <returns>Result.</returns>
        public static Result Failure(string error, params string[] details)
        {
            // The constructor throws ResultException when the error is null or blank.
            return new Result(false, error, details);
        }

        /// <summary>
        /// Returns a failure result.
        /// </summary>
        /// <remarks>When overriding in a derived type, must return a result of the derived type.</remarks>
        /// <param name="result">The result.</param>
        /// <param name="details">The optional details.</param>
        /// <returns>Result.</returns>
        /// <exception cref="ResultException">If the result is <see langword="null" />.</exception>
        /// <exception cref="ResultException">If the result is a success.</exception>
        public static Result Failure(Result result, params string[] details)
        {
            if (result == null)
                throw new ResultException(ResultErrors.FailureIsEmpty);

            if (!result.IsFailure)
                throw new ResultException(ResultErrors.FailureIsInvalid);

            // Copies error and details into a new result, leaving the source unchanged. An
            // HttpResult passed here yields a plain Result, and its status code is lost.
            return Failure(result.Error, result.Details, string.Join(Environment.NewLine, details ?? new string[0]));
        }

        /// <summary>
        /// Returns a failure result.
        /// </summary>
        /// <remarks>Returns a default value for <see cref="T"/>.</remarks>
        /// <param name="error">The error.</param>
        /// <param name="details">The optional details.</param>
        /// <returns>The result value.</returns>
        public static Result<T> Failure<T>(string error, params string[] details)
        {
            // The value is default(T), and Value throws on this failure.
            return new Result<T>(default, false, error, details);
        }

        /// <summary>
        /// Returns a failure result.
        /// </summary>
        /// <remarks>When overriding in a derived type, must return a result of the derived type.</remarks>
        /// <param name="result">The result.</param>
        /// <param name="details">The optional details.</param>
        /// <returns>Result.</returns>
        /// <exception cref="ResultException">If the result is <see langword="null" />.</exception>
        /// <exception cref="ResultException">If the result is a success.</exception>
        public static Result<T> Failure<T>(Result result, params string[] details)
        {
            if (result == null)
                throw new ResultException(ResultErrors.FailureIsEmpty);

            if (!result.IsFailure)
                throw new ResultException(ResultErrors.FailureIsInvalid);

            // As above, with the value type changed to T.
            return Failure<T>(result.Error, result.Details, string.Join(Environment.NewLine, details ?? new string[0]));
        }

        /// <summary>
        /// Returns a failure result.
        /// </summary>
        /// <remarks>When overriding in a derived type, must return a result of the derived type.</remarks>
        /// <param name="result">The result.</param>
        /// <param name="details">The optional details.</param>
        /// <returns>Result.</returns>
        /// <exception cref="ResultException">If the result is <see langword="null" />.</exception>
        /// <exception cref="ResultException">If the result is a success.</exception>
        public static Result<T> Failure<T>(Result<T> result, params string[] details)
        {
            // The cast is needed to reach Failure<T>(Result, ...). Without it this method would
            // call itself.
            return Failure<T>((Result)result, details);
        }

        /// <summary>
        /// Returns a failure result.
        /// </summary>
        /// <remarks>When overriding in a derived type, must return a result of the derived type.</remarks>
        /// <param name="result">The result.</param>
        /// <param name="details">The optional details.</param>
        /// <returns>Result.</returns>
        /// <exception cref="ResultException">If the result is <see langword="null" />.</exception>
        /// <exception cref="ResultException">If the result is a success.</exception>
        public static Result<TOut> Failure<TIn, TOut>(Result<TIn> result, params string[] details)
        {
            // TOut cannot be inferred, so callers name both types. The input value is dropped.
            return Failure<TOut>((Result)result, details);
        }

        /// <summary>
        /// Returns a success result.
        /// </summary>
        /// <remarks>
        /// When overriding in a derived type, must return a result of the derived type and its value should not result in a
        /// <see langword="null" /> exception.
        /// </remarks>
        /// <returns>Result.</returns>
        public static Result Success()
        {
            // The null error is normalized to an empty string, which the success check requires.
            return new Result(true, null);
        }

        /// <summary>
        /// Returns a success result.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <returns>The result value.</returns>
        public static Result<T> Success<T>(T value)
        {
            return new Result<T>(value, true, null);
        }
    }
}
