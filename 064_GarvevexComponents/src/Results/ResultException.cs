using System;
using System.Runtime.Serialization;

namespace Garvevex.Components.Results
{
    /// <summary>
    /// Exception for wrapping result errors.
    /// </summary>
    public class ResultException : Exception
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ResultException"/> class.
        /// </summary>
        public ResultException()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ResultException"/> class.
        /// </summary>
        /// <param name="message">The message.</param>
        public ResultException(string message) : base(message)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ResultException"/> class.
        /// </summary>
        /// <param name="message">The message.</param>
        /// <param name="innerException">The inner exception.</param>
        public ResultException(string message, Exception innerException) : base(message, innerException)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ResultException"/> class.
        /// </summary>
        /// <param name="info">The info.</param>
        /// <param name="context">The context.</param>
        protected ResultException(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }
    }
}
