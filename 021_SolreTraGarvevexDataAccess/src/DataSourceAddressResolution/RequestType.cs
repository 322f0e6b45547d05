namespace SolreTra.Garvevex.DataAccess.DataSourceAddressResolution
{
    /// <summary>
    /// The modes in which a function can be requested.
    /// </summary>
    public enum RequestType
    {
        Online = 0,
        Offline,
        StaticData,
        Simulation,
        MockMce,
        Commissioning,
        /// <summary>
        /// Default mode of the resolver; Function.xml needs a matching entry.
        /// </summary>
        Unknown,
        /// <summary>Commands to a device (uploads): UploadAgent sends them as this function id, SendCommand's.</summary>
        CommandRequest = FunctionId.SendCommand,
    }
}
