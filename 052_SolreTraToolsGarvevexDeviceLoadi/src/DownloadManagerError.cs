/*
 * Defines the download manager's error codes as named unsigned 32-bit values, which can be cast to
 * and from the raw uint codes.
 */
namespace SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers
{
    public enum DownloadManagerError : uint
    {
        /// <summary>
        /// None is 1 rather than 0, so a zeroed or default DownloadManagerError matches no named
        /// member, and a success check must compare against None rather than default.
        /// </summary>
        None = 1,
        /// <summary>
        /// The failure codes run without gaps from 40 to 78, and values 2 to 39 have no name here.
        /// </summary>
        GenericError = 40,
        ServerBusy = 41,
        InvalidModelName = 42,
        InvalidSequenceNumber = 43,
        UnableToGetListElement = 44,
        FailedToAcquireMemory = 45,
        UnableToReadAttributes = 46,
        UnableToConnectToDeviceObject = 47,
        UnableToConnectToFileObject = 48,
        IncorrectDataType = 49,
        AtomicWriteFileFailed = 50,
        ReinitializeDeviceFailed = 51,
        FileIsTooLarge = 52,
        InvalidLoadType = 53,
        BufferHasBeenReleased = 54,
        BothBuffersAreBusy = 55,
        UnspecifiedFileRequested = 56,
        AtomicReadFileFailed = 57,
        FileSizeMismatch = 58,
        NoEndOfFileReceived = 59,
        NoValidSession = 60,
        UnknownTargetReply = 61,
        UnableToDecodeData = 62,
        UnableToEncodeData = 63,
        MulticastPrimaryFailure = 64,
        DmcsMismatch = 65,
        AcsMismatch = 66,
        PossibleVersionMismatch = 67,
        SwitchoverCommandFailed = 68,
        NoOperationRequested = 69,
        PingFailed = 70,
        MulticastAborted = 71,
        DelaySendFailed = 72,
        MulticastUnexpectedState = 73,
        SubordinateNodeTableStatusReadFailed = 74,
        SubordinateNodeTableToggleOutOfRetries = 75,
        MulticastResponderFailed = 76,
        MulticastBehaviorWriteFailed = 77,
        SubordinateMulticastTooLarge = 78
    }
}
