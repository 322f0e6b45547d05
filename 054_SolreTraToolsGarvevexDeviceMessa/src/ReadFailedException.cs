namespace SolreTra.Tools.Garvevex.DeviceMessaging
{
    using System;

    /// <summary>
    /// A network-level error occurred trying to acquire data
    /// </summary>
    public class ReadFailedException : Exception
    {
        /// <summary>
        /// The request that generated the error
        /// </summary>
        public Requests.ReadPropertyMultiple Request { get; }

        /// <summary>
        /// Binding or network-level error code describing the problem encountered
        /// </summary>
        public uint ErrorCode { get; }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="errorCode">The error code to report</param>
        /// <param name="request">The request that generated the error</param>
        public ReadFailedException(uint errorCode, Requests.ReadPropertyMultiple request) : this(errorCode)
        {
            // The request is optional context; the message is built from the code alone.
            this.Request = request;
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="errorCode">The error code to report</param>
        public ReadFailedException(uint errorCode) : base(string.Format("The read failed with code {0}.", errorCode))
        {
            // Message reads like "The read failed with code 431."
            this.ErrorCode = errorCode;
        }
    }
}
