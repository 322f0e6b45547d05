namespace SolreTra.Garvevex.DataAccess.DataSourceAddressResolution
{
    /// <summary>
    /// The mode in which a function is requested.
    /// </summary>
    public enum RequestType
    {
        /// <summary>
        /// Names must match the "mode" attribute values in the function configuration file.
        /// </summary>
        Online = 0,
        Offline = 1,
        StaticData = 2,
        Simulation = 3,
        MockMce = 4,
        Commissioning = 5,
        Unknown = 6,
    }
}
