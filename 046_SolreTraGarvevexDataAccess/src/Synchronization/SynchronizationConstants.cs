namespace SolreTra.Garvevex.DataAccess.Synchronization
{
    /// <summary>The command and property numbers of a device's load (download) manager.</summary>
    internal static class Constants
    {
        /// <summary>Commands of the load manager.</summary>
        internal enum SynchronizeCommand : ushort
        {
            START_DOWNLOAD_SESSION = 670,
            DOWNLOAD_NEXT_BLOCK = 232,
            UPLOAD_NEXT_BLOCK = 233,
        }

        /// <summary>Device properties a download session names (enum set of the session request).</summary>
        internal enum EcnDeviceProperty : ushort
        {
            MODEL_NAME = 70,
            ACS_VERSION = 4128,
            DMCS_VERSION = 4129,
        }
    }

    /// <summary>The positions of the answer parameters of a start-download-session command (0 is its status).</summary>
    internal enum StartDownloadSessionProperties
    {
        LoadManagerReference = 1,
        LoadSessionId = 2,
        TransferSize = 3,
    }

    /// <summary>The code a download transfers, as the session request numbers it.</summary>
    internal enum CodeDownloadType : ushort
    {
        Undefined = 0,
        BootCode,
        MainCode,
        MainCodeAndDeleteApplication,
        RadioCode,
        Objects,
        Background,
    }
}
