namespace SolreTra.Garvevex.DataAccess.Synchronization.Common
{
    /// <summary>The load operations a command asks for.</summary>
    public enum OperationType
    {
        TRFFHND = 0,
        TRFFDWN,
        TRFFGPL2UPL,
        /// <summary>3: the command handler takes operation 3 as the upload.</summary>
        TransferApplicationToComputer,
        BACNET_UPLOAD,
        TransferApplicationToDevice,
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
        Logic,
        /// <summary>001's names of the application download and (Transfer to Computer) upload.</summary>
        APPLICATION_LOADING = TransferApplicationToDevice,
        Info = TransferApplicationToComputer,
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

    /// <summary>The status a device reports while loading: the download manager's numbers (052 reads the same).</summary>
    public enum LoadStatus
    {
        OK = 1,
        NotApplicable = 7,
        Error = 0,
        ReadyForNextBlock = 4,
        ReadyForNextFile = 15,
        RetrievingDeviceStatus = 2,
        TransferComplete = 5,
        TransferToDeviceInProgress = 3,
        TransferToDeviceSuccessful = 10,
        TransferToDeviceFailed = 11,
        SeededTransferToDeviceSuccessful = 14,
        TransferToComputerInProgress = 6,
        TransferToComputerSuccessful = 12,
        TransferToComputerFailed = 13,
    }

    /// <summary>The steps of a load a command handler goes through (a command's StatusEnumValue, a ushort).</summary>
    public enum LoadAction : ushort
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

    /// <summary>What a download task transfers: the load type a download session names (052's DownloadManagerLoadType).</summary>
    public enum DownloadType
    {
        Undefined = 0,
        BootCode = 1,
        MainCode = 4,
        MainCodeAndDeleteApplication = 2,
        RadioCode = 6,
        Objects = 3,
        Background = 7,
    }

    /// <summary>Which rows a command status query returns (001 asks for 1, the entire set, and ends a pass when none is left).</summary>
    public enum StatusType
    {
        EntireSet = 1,
        ModifiedCurrent = 0,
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
