using System;
using System.Collections.Generic;

namespace Garvevex.Components.Models
{
    /// <summary>
    /// Equality compares Value exactly, case included. DeviceReference is the text before the first
    /// '/', e.g. "dev1" for "dev1/obj.a", or the whole value when there is none.
    /// </summary>
    public sealed class FullyQualifiedReference : ValueObject
    {
        private FullyQualifiedReference(string value)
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
        /// Gets the device reference.
        /// </summary>
        public string DeviceReference => Value.Split('/')[0];

        /// <summary>
        /// Creates a <see cref="FullyQualifiedReference"/>.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <returns>The result.</returns>
        /// <exception cref="ArgumentNullException">If the value is <see langword="null" />.</exception>
        public static FullyQualifiedReference Create(string value)
        {
            string sanitizedValue = (value ?? string.Empty).Trim();

            // Whitespace-only input also throws ArgumentNullException, not only null.
            if (string.IsNullOrEmpty(sanitizedValue))
                throw new ArgumentNullException(nameof(value));

            return new FullyQualifiedReference(sanitizedValue);
        }

        /// <summary>
        /// Creates a <see cref="FullyQualifiedReference"/>.
        /// </summary>
        /// <param name="parentFqr">The parent reference.</param>
        /// <param name="localUniqueIdentifier">The local unique identifier.</param>
        /// <returns>The result.</returns>
        public static FullyQualifiedReference Create(string parentFqr, string localUniqueIdentifier)
        {
            // The first level is joined with '/' and deeper ones with '.'. For example,
            // ("dev1","obj") gives "dev1/obj", and ("dev1/obj","a") gives "dev1/obj.a". An empty
            // local identifier returns the parent unchanged.
            return string.IsNullOrEmpty(localUniqueIdentifier)
                ? new FullyQualifiedReference(parentFqr)
                : new FullyQualifiedReference(parentFqr.Contains("/")
                    ? $@"{parentFqr}.{localUniqueIdentifier}"
                    : $@"{parentFqr}/{localUniqueIdentifier}");
        }
    }
}
