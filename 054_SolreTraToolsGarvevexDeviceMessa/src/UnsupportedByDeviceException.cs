using System;

namespace SolreTra.Tools.Garvevex.DeviceMessaging
{
    /// <summary>
    /// Indicates a call was made to query or chagne a property on a controller that it does not support.
    /// </summary>
    public class UnsupportedByDeviceException : Exception
    {
        /// <summary>
        /// Message indicating an exception was caused by a call to query or chagne a property on a controller that it does not support.
        /// </summary>
        public UnsupportedByDeviceException() : base("The remote device does not support the requested operation.") { }

        /// <summary>
        /// Message indicating an exception was caused by a call to query or chagne a property on a controller that it does not support.
        /// </summary>
        /// <param name="message">Message to use instead of the default.</param>
        public UnsupportedByDeviceException(String message) : base(message) { }

        /// <summary>
        /// Message indicating an exception was thrown from the caller and causes the current exception.
        /// The originating exception is used as the causing inner exception.
        /// </summary>
        /// <param name="inner">Originating exception causing the current exception to be thrown.</param>
        public UnsupportedByDeviceException(Exception inner) : base("The remote device does not support the requested operation.", inner) { }

        /// <summary>
        /// Message indicating an exception was thrown from the caller and causes the current exception.
        /// The originating exception is used as the causing inner exception.
        /// </summary>
        /// <param name="message">Message to use instead of the default.</param>
        /// <param name="inner">Originating exception causing the current exception to be thrown.</param>
        public UnsupportedByDeviceException(String message, Exception inner) : base(message, inner) { }
    }
}
