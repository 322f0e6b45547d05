namespace Evvedor.Ui.Model
{
    /// <summary>
    /// Represent the module.
    /// </summary>
    public enum ProxyRequester
    {
        /// <summary>
        /// License module.
        /// </summary>
        LicenseModule,

        /// <summary>
        /// Update module.
        /// </summary>
        UpdateModule,

        Common
    }
}
