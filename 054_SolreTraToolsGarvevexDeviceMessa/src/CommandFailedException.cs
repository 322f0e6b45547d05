namespace SolreTra.Tools.Garvevex.DeviceMessaging
{
    using System;

    /// <summary>
    /// Some command returned an error code; in addition to error information, provides access to the action that returned the code.
    /// </summary>
    public class CommandFailedException : Exception
    {
        /// <summary>
        /// The request that generated the error
        /// </summary>
        public Requests.SendCommand Request { get; }

        /// <summary>
        /// Binding or network-level error code describing the problem encountered
        /// </summary>
        public uint ErrorCode { get; }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="errorCode">The error code to report</param>
        /// <param name="request">The request that generated the error</param>
        public CommandFailedException(uint errorCode, Requests.SendCommand request) : this(errorCode)
        {
            // The message comes from the chained constructor, which includes the code.
            this.Request = request;
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="errorCode">The error code to report</param>
        /// <param name="message">Additional information to include in the human-readable messge reporting the error</param>
        /// /// <param name="request">The request that generated the error</param>
        public CommandFailedException(uint errorCode, string message, Requests.SendCommand request) : this(errorCode, message)
        {
            this.Request = request;
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="errorCode">The error code to report</param>
        public CommandFailedException(uint errorCode) : base(string.Format("The command failed with code {0}.", errorCode))
        {
            // Message reads like "The command failed with code 432."
            this.ErrorCode = errorCode;
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="errorCode">The error code to report</param>
        /// <param name="message">Additional information to include in the human-readable messge reporting the error</param>
        public CommandFailedException(uint errorCode, string message) : base(message)
        {
            // The caller's message replaces the default one, so the code appears in the text only
            // if the caller adds it.
            this.ErrorCode = errorCode;
        }
    }
}
