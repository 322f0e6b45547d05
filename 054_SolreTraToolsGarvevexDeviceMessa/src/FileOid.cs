namespace SolreTra.Tools.Garvevex.DeviceMessaging
{
    /// <summary>
    /// The numbering is explicit and runs without gaps from 0 to 35. Renumbering or reordering
    /// members changes the underlying uint of each affected kind.
    /// </summary>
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
        Rdr2sFirmware = 17,
        KeypadFirmware = 18,
        ErrorLog = 19,
        PointMapping = 20,
        Dictionary = 21,
        SaveOverReload = 22,
        OidToPathMap = 23,
        RadioCode = 24,
        FlashMemory = 25,
        TrendSamples = 26,
        EventSamples = 27,
        MoiTracking = 28,
        ViewDef = 29,
        RemotePackage = 30,
        Template = 31,
        CRCValidation = 32,
        Backup = 33,
        Restore = 34,
        NetworkPackage = 35,
    }
}
