using SolreTra.Tools.Garvevex.DeviceMessaging.Requests;
using System;

namespace SolreTra.Tools.Garvevex.DeviceMessaging.Mce
{
    /// <summary>
    /// Indicates an error after receiving a response packet from an MCE.
    /// </summary>
    public class MceCommandException : CommandFailedException
    {
        /// <summary>
        /// Constructs a new instance from the given properties.
        /// </summary>
        /// <param name="code">The error code the device provided.</param>
        /// <param name="request">The request that had the error.</param>
        public MceCommandException(uint code, SendCommand request)
            : base(code, "The MCE failed when running internal commands", request)
        {
        }
    }

    /// <summary>
    /// Defines an exception that occurs when failing to initialize a dependency to the MCE native library.
    /// </summary>
    public class MceStartupException : Exception
    {
        /// <summary>
        /// Drived types can call this constructor to set the exception message.
        /// </summary>
        /// <param name="message">The message that describes the error.</param>
        public MceStartupException(string message)
            : base(message)
        {
        }
    }

    /// <summary>
    /// Defines the exception that is thrown when no connection could be made while trying to establish 
    /// a network data link with the given parameters.
    /// </summary>
    public class NoConnectionEstablishedException : Exception
    {
        /// <summary>
        /// Constructs a new instance from the given properties.
        /// </summary>
        /// <param name="errorCode">The error code the device provided.</param>
        public NoConnectionEstablishedException(DataLinkErrorCode errorCode) : base("The data link declined to be established with the given parameters")
        {
            // Kept so callers can tell why the data link refused, since the message text is the
            // same for every refusal.
            ErrorCode = errorCode;
        }

        /// <summary>
        /// Gets an error code providing more information about why the data link was not able to be established.
        /// </summary>
        public DataLinkErrorCode ErrorCode { get; }
    }
}
