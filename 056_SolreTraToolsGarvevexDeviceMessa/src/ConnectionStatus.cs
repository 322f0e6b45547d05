namespace SolreTra.Tools.Garvevex.DeviceMessaging.Mce
{
    /// <summary>
    /// Disconnected is first, so it is the default value of an uninitialised field.
    /// </summary>
    public enum ConnectionStatus
    {
        Disconnected,
        Connected,
        Connecting,
        Disconnecting
    }
}
