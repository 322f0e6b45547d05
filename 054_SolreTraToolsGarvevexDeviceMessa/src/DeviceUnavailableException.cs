namespace SolreTra.Tools.Garvevex.DeviceMessaging
{
    using System;
    using global::System.Collections.Generic;

    /// <summary>
    /// A command failed because its target device could not be reached.
    /// </summary>
    public class DeviceUnavailableException : CommandFailedException
    {
        /// <summary>
        /// The hexadecimal value 0x1AF is the decimal 431, one below DeviceOfflineStatus.
        /// </summary>
        internal const UInt32 ObjectNotBoundStatus = 0x000001AF; // 431
        internal const UInt32 DeviceOfflineStatus = 432;

        internal const UInt32 AbortOtherStatus = 34616;

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="code">The error code, not including Atomix's 0x8000 prefix</param>
        /// <param name="request">The request that led to the error</param>
        public DeviceUnavailableException(uint code, Requests.SendCommand request)
            : base(code, "The device could not be reached", request)
        {
        }
    }
}
