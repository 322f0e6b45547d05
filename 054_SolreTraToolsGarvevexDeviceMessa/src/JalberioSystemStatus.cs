/*
 * Numbers the system statuses as uint values. The grouped statuses have explicit numbers with
 * gaps, and the detailed statuses run from 46 to 79. Casting a raw number that falls in a gap
 * gives an unnamed enum value rather than an error.
 */
using SolreTra.Tools.Garvevex.DataTypes;

namespace SolreTra.Tools.Garvevex.DeviceMessaging
{
    public enum JalberioSystemStatus : uint
    {
        /// <summary>
        /// Because this is 0, a default-initialised field reads as MainCodeRequired.
        /// </summary>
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
        /// <summary>
        /// The detailed statuses start at 46, directly after this value, so any new grouped status
        /// numbered above 45 would collide with them.
        /// </summary>
        Unknown = 45,

        // Detailed statuses that JalberioSystemStatusExtensions folds into the groups above. No file
        // gives their numbers: they follow Unknown so that no listed status changes.
        DefaultConfigLinkError = 46,
        DefaultProgLinkError = 47,
        FixedConfigLinkError = 48,
        FixedProgLinkError = 49,
        FixedUserLinkError = 50,
        DefaultConfigLoading = 51,
        DownloadConfigErrors = 52,
        DownloadCommFailure = 53,
        DownloadOutOfFlash = 54,
        FixedConfigLoading = 55,
        FixedProgLoading = 56,
        FixedUserLoading = 57,
        LibraryKitMismatch = 58,
        UnableToEarlyBind = 59,
        UploadCommFailure = 60,
        UploadDevNotResponding = 61,
        UploadFileCorrupt = 62,
        UploadConfigPerm = 63,
        UploadUserPerm = 64,
        DownloadRequired = 65,
        SetFactoryDefault = 66,
        BackingUp = 67,
        DeletingFlash = 68,
        NoCompatibleKit = 69,
        OpNotSupported = 70,
        OpFailed = 71,
        NoCerts = 72,
        InvalidCert = 73,
        ExpiredCert = 74,
        UntrustedCert = 75,
        CertNotYetValid = 76,
        KickoutCertNotPresent = 77,
        CertChainNotRecognized = 78,
        /// <summary>
        /// This is the highest defined value; anything above 79 is unnamed.
        /// </summary>
        ChainAlgorithmWrong = 79
    }
}
