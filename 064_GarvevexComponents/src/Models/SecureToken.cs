/*
 * Turns raw Authorization header text into a token value object. Create trims the text, strips a
 * leading Bearer prefix in any letter case, and wraps what remains. It returns a failure result
 * when nothing is left. Equality compares only the token text, through ValueObject.
 */
using System;
using System.Collections.Generic;
using Garvevex.Components.Constants;
using Garvevex.Components.Results;

namespace Garvevex.Components.Models
{
    public sealed class SecureToken : ValueObject
    {
        private SecureToken(string value)
        {
            Value = value;
        }

        /// <inheritdoc />
        protected override IEnumerable<object> GetEqualities()
        {
            yield return Value;
        }

        /// <summary>
        /// Gets the value.
        /// </summary>
        public string Value { get; }

        /// <summary>
        /// Creates a <see cref="SecureToken"/> for the specified value.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <returns>The result.</returns>
        public static Result<SecureToken> Create(string value)
        {
            Result<SecureToken> CreateResult(string token)
            {
                return token.Length == 0
                    ? Result.Failure<SecureToken>(ComponentErrors.EmptyToken)
                    : Result.Success(new SecureToken(token));
            }

            string bearerToken = ComponentValues.BearerTokenPrefix;
            value = (value ?? string.Empty).Trim();

            // Text shorter than the prefix cannot hold it, and this guard keeps Substring in
            // range; "abc" becomes the token as is.
            if (value.Length < bearerToken.Length)
                return CreateResult(value);

            // "bearer xyz" yields "xyz", while a bare "Bearer" trims to empty and fails with
            // EmptyToken.
            if (string.Compare(value.Substring(0, bearerToken.Length), bearerToken,
                    StringComparison.OrdinalIgnoreCase) == 0)
                value = value.Substring(bearerToken.Length).Trim();

            return CreateResult(value);
        }
    }
}
