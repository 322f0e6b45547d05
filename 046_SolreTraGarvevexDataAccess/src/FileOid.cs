namespace SolreTra.Garvevex.DataAccess
{
    /// <summary>The file object instances of a device (class FILE), as the device numbers them.</summary>
    public enum FileOid : uint
    {
        None = 0,
        BootCode = 1,
        MainCode = 2,
        Moi = 3,
        Mao = 4,
        OperatingSystem = 5,
        Resource = 6,
        Checkout = 7,
        ToolInfo = 8,
        ConfigInfo = 9,
        Ui = 10,
        PssStatic = 11,
        PssDynamic = 12,
        BackupMoi = 13,
        CreateMoi = 14,
        DeleteMoi = 15,
        WriteMoi = 16,
        ErrorLog = 19,
        RadioCode = 24,
        RemotePackage = 30,
        NetworkPackage = 35,
    }

    /// <summary>The provisioning state of a subordinate device.</summary>
    public enum SubordinateDeviceProvisionerState : ushort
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
        ProgressIndicator = 13,
    }
}
