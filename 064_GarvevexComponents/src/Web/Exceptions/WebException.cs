using System;
using System.Runtime.Serialization;

namespace Garvevex.Components.Web.Exceptions
{
    /// <summary>
    /// Exception for wrapping web errors.
    /// </summary>
    public class WebException : Exception
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="WebException"/> class.
        /// </summary>
        public WebException()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="WebException"/> class.
        /// </summary>
        /// <param name="message">The message.</param>
        public WebException(string message) : base(message)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="WebException"/> class.
        /// </summary>
        /// <param name="message">The message.</param>
        /// <param name="innerException">The inner exception.</param>
        public WebException(string message, Exception innerException) : base(message, innerException)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="WebException"/> class.
        /// </summary>
        /// <param name="info">The info.</param>
        /// <param name="context">The context.</param>
        protected WebException(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }
    }
}
