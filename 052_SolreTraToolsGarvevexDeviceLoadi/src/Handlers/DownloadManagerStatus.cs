/*
 * Internal status codes stored as uint; Error is 0, so a default value reads as Error, and values
 * 7 to 9 have no name.
 */
namespace SolreTra.Tools.Garvevex.DeviceLoading.DownloadManagerTransfers.Handlers
{
    enum DownloadManagerStatus : uint
    {
        Error = 0,
        Ok = 1,
        RetrievingDeviceStatus = 2,
        TransferToDeviceInProgress = 3,
        ReadyForNextBlock = 4,
        TransferComplete = 5,
        TransferToComputerInProgress = 6,
        TransferToDeviceSuccessful = 10,
        TransferToDeviceFailed = 11,
        TransferToComputerSuccessful = 12,
        TransferToComputerFailed = 13,
        SeededTransferToDeviceSuccessful = 14,
        ReadyForNextFile = 15
    }
}
