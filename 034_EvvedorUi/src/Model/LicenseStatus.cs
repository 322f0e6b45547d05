namespace Evvedor.Ui.Model
{
    /// <summary>
    /// The possible status for a license
    /// </summary>
    public enum LicenseStatus
    {
        /// <summary>
        /// Software is not yet licensed
        /// </summary>
        Unlicensed,

        /// <summary>
        /// Software is currently licensed
        /// </summary>
        Licensed,

        /// <summary>
        /// Software already has an expired license
        /// </summary>
        Expired,
    }
}
