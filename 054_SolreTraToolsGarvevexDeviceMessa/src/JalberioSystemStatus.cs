using SolreTra.Tools.Garvevex.DataTypes;

namespace SolreTra.Tools.Garvevex.DeviceMessaging
{
    /// <summary>
    /// The values are sparse. Casting an unlisted uint gives an unnamed value instead of throwing,
    /// so the gaps must be handled by callers.
    /// </summary>
    public enum JalberioSystemStatus : uint
    {
        MainCodeRequired = 0,
        DownloadInProgress = 1,

        Startup = 5,
        Operational = 6,
        UploadInProgress = 7,

        BootCodeRequired = 11,
        StartupCodeRequired = 12,
        InstancesDeleted = 15,
        DictionaryRequired = 17,
        ArchiveDatabaseCrcError = 18,
        ResetNeeded = 19,
        OperationInProgress = 22,
        OperationFailed = 25,
        ArchiveDownloadRequired = 30,
        MaxApplicationSizeExceeded = 31,
        CertificateError = 36,
        NonOperational = 44,
        Unknown = 45
    }
}
