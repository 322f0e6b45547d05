using System;

namespace SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers
{
    /// <summary>
    /// Represents an error that occurred while using the Download Manager service
    /// </summary>
    public class DownloadManagerException : Exception
    {
        /// <summary>
        /// Returns the error code for the Download Manager error code field
        /// </summary>
        public uint ErrorCode { get; private set; }
        
        /// <summary>
        /// Creates a new instance to represent a general Download Manager error
        /// </summary>
        /// <param name="errorCode">The raw error code recieved</param>
        public DownloadManagerException(uint errorCode)
            : base($"Encountered a problem while using the Download Manager (error code {errorCode}).")
        {
            // The raw code is kept apart from the message so callers can branch on the number
            // without parsing text.
            ErrorCode = errorCode;
        }

        /// <summary>
        /// Creates a new instance to represent a general Download Manager error
        /// </summary>
        /// <param name="errorCode">The raw error code received</param>
        /// <param name="message">A message describing the error</param>
        public DownloadManagerException(uint errorCode, string message)
            : base($"Encountered a problem while using the Download Manager (error code {errorCode}): {message}")
        {
            // The message is appended after the code, so the text always reads "(error code N):
            // message".
            ErrorCode = errorCode;
        }
    }

    /// <summary>
    /// Represents the error NC_IN_USE (Download Manager error code 41), happens when
    /// two devices attempt to communicate with a Download Manager at the same time.
    /// </summary>
    internal class DownloadManagerBusyException : DownloadManagerException
    {
        /// <summary>
        /// Code 41 is fixed here; callers catching the base type still see ErrorCode 41 and can
        /// tell a busy service apart from other failures.
        /// </summary>
        public DownloadManagerBusyException() : base((uint)DownloadManagerError.ServerBusy, "The Download Manager is in use by a different client.") { }
    }

    /// <summary>
    /// Represents the error NC_NOT_SUPPORTED (Download Manager error code 53), happens when
    /// one tries to use a feature that is unknown or otherwise unsupported.
    /// </summary>
    internal class DownloadManagerUnsupportedOperationException : DownloadManagerException
    {
        /// <summary>
        /// Code 53 is fixed here, so a rejected load type reaches callers as ErrorCode 53 on the
        /// base exception type.
        /// </summary>
        public DownloadManagerUnsupportedOperationException() : base((uint)DownloadManagerError.InvalidLoadType, "The Download Manager service does not support the requested load type.") { }
    }
}
