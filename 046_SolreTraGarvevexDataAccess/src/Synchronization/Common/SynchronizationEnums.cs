namespace SolreTra.Garvevex.DataAccess.Synchronization.Common
{
    /// <summary>The load operations a command asks for.</summary>
    public enum OperationType
    {
        TRFFHND = 0,
        TRFFDWN,
        TRFFGPL2UPL,
        APPLICATION_LOADING,
        BACNET_UPLOAD,
        TransferApplicationToDevice,
        TransferApplicationToComputer,
        TransferBootCodeToDevice,
        TransferMainCodeToDevice,
        TransferRadioCodeToDevice,
        TransferMainAndRadioCodeToDevice,
        SimultaneousMainAndRadioTransferToDevice,
        SeededMainAndRadioTransferToDevice,
        TransferCheckoutFileToDevice,
        TransferRemotePackageToDevice,
        TransferToDeviceInBackground,
        DownloadOffboardDirect,
        DownloadOffboardIndirect,
        UploadApplication,
        UploadCheckoutFile,
        UploadPssFiles,
        Attribute,
        ObjectProperty,
        Binary,
        Info,
        Logic,
    }

    /// <summary>The states of a command (7 completed, 8 failed, 9 aborted, as the clients read them).</summary>
    public enum CommandState
    {
        Pending = 0,
        Waiting = 1,
        Activated = 2,
        Executing = 3,
        Commanded = 4,
        TransferringToDevice = 5,
        TransferringToComputer = 6,
        CompletedSuccessfully = 7,
        Completed = 7,
        Failed = 8,
        Aborted = 9,
        Deleted = 10,
    }

    /// <summary>The phases a load goes through. A command takes only 0 to 5 (Command.OperPhase), so the phases the
    /// code sets come first; the media and activate phases are only looked for.</summary>
    public enum OperationPhase
    {
        NotStarted = 0,
        PreparingForLoad,
        TransferringFiles,
        TransferComplete,
        OperationComplete,
        Media,
        DuringMedia,
        Activate,
        DuringActivate,
    }

    /// <summary>The status a device reports while loading.</summary>
    public enum LoadStatus
    {
        OK = 0,
        NotApplicable,
        Error,
        ReadyForNextBlock,
        ReadyForNextFile,
        RetrievingDeviceStatus,
        TransferComplete,
        TransferToDeviceInProgress,
        TransferToDeviceSuccessful,
        TransferToDeviceFailed,
        SeededTransferToDeviceSuccessful,
        TransferToComputerInProgress,
        TransferToComputerSuccessful,
        TransferToComputerFailed,
    }

    /// <summary>The steps of a load a command handler goes through.</summary>
    public enum LoadAction
    {
        InitDownload = 0,
        StartingDownloadSession,
        StartDownload,
        GetDownloadFiles,
        GetObjectFiles,
        Downloading,
        DownloadComplete,
        InitUpload,
        StartingUploadSession,
        Uploading,
        UploadCafFile,
        UploadComplete,
        GetDeviceStatus,
        Failed,
    }

    /// <summary>What a download task transfers.</summary>
    public enum DownloadType
    {
        Undefined = 0,
        BootCode,
        MainCode,
        MainCodeAndDeleteApplication,
        RadioCode,
        Objects,
        Background,
    }

    /// <summary>Which rows a command status query returns.</summary>
    public enum StatusType
    {
        EntireSet = 0,
        ModifiedCurrent,
    }

    /// <summary>What a user does to a submitted command.</summary>
    public enum CommandAction
    {
        Cancel = 0,
        Delete,
        ContinueSubnetOperation,
    }

    /// <summary>The state of a device discovery.</summary>
    public enum DiscoveryStatus
    {
        DiscoveryCompleted = 0,
        DiscoveryInProgress = 1,
        InProgress = DiscoveryInProgress,
        DiscoveryAborted = 2,
    }
}
