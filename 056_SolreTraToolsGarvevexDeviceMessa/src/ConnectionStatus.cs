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
        Disconnecting,
        // The names Disconnect (056) and 001 wait on and show.
        NotConnected = Disconnected,
        InProgress = Connecting
    }
}
