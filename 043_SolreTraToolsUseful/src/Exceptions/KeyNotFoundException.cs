using SolreTra.Tools.Useful.Common;
using System;
using System.Runtime.Serialization;

namespace SolreTra.Tools.Useful.Exceptions
{
    /// <summary>
    /// An exception that directly represents the common failed lookup exception for a dictionary or map.  Similar to the one defined by <see cref="System.Collections.Generic.KeyNotFoundException"/>, but meant to provide more detailed information as well as easy integration back into existing code.
    /// </summary>
    /// <typeparam name="TKey">The <see cref="Type"/> of key the exception represents.</typeparam>
    /// <inheritdoc />
    [Serializable]
    public class KeyNotFoundException<TKey> : Exception
    {
        #region Properties

        /// <summary>
        /// An optional value describing the key value that was being searched for.
        /// </summary>
        public Optional<TKey> Key { get; }

        /// <summary>
        /// An optional string describing the variable name that the of key requested was searched for, used to aide in finding the error in <strong>source</strong> code.
        /// </summary>
        public Optional<string> VariableName { get; }

        #endregion // Properties

        #region Constructors

        /// <summary>
        /// Creates a new instance of this <see cref="KeyNotFoundException"/> with the given <paramref name="key"/>, which can help the programmer to identify where the error may have arisen during runtime.
        /// </summary>
        /// <param name="key">The key that was not found.</param>
        /// <inheritdoc />
        public KeyNotFoundException(TKey key) : base($"The key '{key}' was not found.")
        {
            // Key is Defined even when key is null, so "defined" means the key was supplied, not
            // that it is non-null.
            Key = Optional<TKey>.Defined(key);
            VariableName = Optional<string>.NotDefined();
        }

        /// <summary>
        /// Creates a new instance of this <see cref="KeyNotFoundException"/> with the given <paramref name="key"/> and <paramref name="variableName"/>, which can help the programmer identify where the error arose in the <strong>source</strong> code.
        /// </summary>
        /// <param name="key">The key that was not found.</param>
        /// <param name="variableName">The name of the variable that contains the key, or is being referenced by the key, etc.  Just a line of text to help the programmer find the source location of the error (it's just a string).</param>
        /// <inheritdoc />
        public KeyNotFoundException(TKey key, string variableName) : base($"The key '{key}' was not found in {variableName}.")
        {
            // variableName is stored as Defined even when it is null; the message then shows an
            // empty name.
            Key = Optional<TKey>.Defined(key);
            VariableName = Optional<string>.Defined(variableName);
        }

        /// <summary>
        /// Creates a new instance of this <see cref="KeyNotFoundException"/> which has no key information.
        /// </summary>
        /// <inheritdoc />
        public KeyNotFoundException() : base("The requested key was not found.")
        {
            Key = Optional<TKey>.NotDefined();
            VariableName = Optional<string>.NotDefined();
        }

        #endregion // Constructors

        #region Serialization

        /// <inheritdoc />
        protected KeyNotFoundException(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            // Keys must match GetObjectData; both properties go through Optional, so TKey must be
            // serializable.
            Key = (Optional<TKey>)info.GetValue(nameof(Key), typeof(Optional<TKey>));
            VariableName = (Optional<string>)info.GetValue(nameof(VariableName), typeof(Optional<string>));
        }

        /// <inheritdoc />
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            if (info == null)
            {
                throw new ArgumentNullException(nameof(info));
            }

            info.AddValue(nameof(Key), Key, typeof(Optional<TKey>));
            info.AddValue(nameof(VariableName), VariableName, typeof(Optional<string>));

            base.GetObjectData(info, context);
        }

        #endregion // Serialization
    }
}
