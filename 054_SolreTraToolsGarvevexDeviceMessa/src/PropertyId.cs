namespace SolreTra.Tools.Garvevex.DeviceMessaging
{
    /// <summary>
    /// BACnet property identifiers read by name.
    /// </summary>
    internal enum PropertyId : uint
    {
        PROP_MODEL_NAME = 70
    }
}
