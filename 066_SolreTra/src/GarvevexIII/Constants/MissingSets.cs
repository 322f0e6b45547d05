namespace SolreTra.GarvevexIII.Constants
{
    /// <summary>Enum set ids (numbers as in 011's EnumSet).</summary>
    public enum EnumSets : ushort
    {
        GarvevexDisplayPrecision = 0,
        GarvevexUnits = 507,
        AttributeNums = 509,
        Booleans = 286,
        Unknown = 65534,
        Invalid = 65535,
    }

    /// <summary>BACnet command priority: 1 is the highest; None is no priority.</summary>
    public enum Priority : ushort
    {
        None = 0,
        Highest = 1,
    }

    /// <summary>BACnet reliability.</summary>
    public enum Reliability : ushort
    {
        NoFaultDetected = 0,
    }

    /// <summary>Status of a generic item call.</summary>
    public enum GenericItemStatus
    {
        Good = 0,
        CallFailedInvalidParameter = 1,
        StorageLocationNotFound = 2,
    }

    /// <summary>Property ids of generic items.</summary>
    public enum PropertyId
    {
        ZipFileContents = 1,
    }

    /// <summary>Command ids (enum set 504).</summary>
    public enum CommandId : ushort
    {
    }

    /// <summary>Task ids of the supervisor's MMS diagnostics.</summary>
    public enum MMSTaskId : ushort
    {
    }

    /// <summary>Object status (enum set 505).</summary>
    public enum ObjectStatus : ushort
    {
    }

    /// <summary>Audit strings of the dial-up (ADS) connection.</summary>
    public enum AuditStrings : ushort
    {
        ADSCD_AUTHENTICATION_FAILURE = 1,
        ADSCD_DEVICE_DOESNOT_EXIST = 2,
        ADSCD_DEVICE_NOT_READY = 3,
        ADSCD_HARDWARE_FAILURE = 4,
        ADSCD_NO_DIALTONE = 5,
        ADSCD_TRY_AGAIN = 6,
    }
}
