namespace Evvedor.Ui.ViewModel
{
    /// <summary>
    /// How input for offline activation is supplied: license files or a license string.
    /// </summary>
    public enum OfflineOption
    {
        /// <summary>
        /// Present the action of passing the license file or files.
        /// </summary>
        LicenseFile,

        /// <summary>
        /// Present the action of passing the license string.
        /// </summary>
        LicenseString
    }
}
