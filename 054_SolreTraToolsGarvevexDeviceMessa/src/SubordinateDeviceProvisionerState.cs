namespace SolreTra.Tools.Garvevex.DeviceMessaging
{
    /// <summary>
    /// Unknown is 0, so a default-initialised field reads as Unknown. The states run without gaps
    /// from 0 to 13.
    /// </summary>
    public enum SubordinateDeviceProvisionerState
    {
        Unknown = 0,
        DeterminingProvisioning = 1,
        NoPackageAvailableForThisDevice = 2,
        NoProvisioningRequired = 3,
        WaitingToProvision = 4,
        Provisioning = 5,
        ProvisioningComplete = 6,
        ProvisioningFiled = 7,
        UnableToProvision = 8,
        ProvisioningFailedAutoRetryAfterDelay = 9,
        NotSupported = 10,
        StagingFiles = 11,
        ApplyingStagedFiles = 12,
        ProgressIndicator = 13
    }
}
