namespace Evvedor.Ui.ViewModel
{
    /// <summary>
    /// The possible result for a license required dialog
    /// </summary>
    public enum LicenseRequiredDialogResult
    {
        /// <summary>
        /// Represents Ok/Yes result
        /// </summary>
        Yes,

        /// <summary>
        /// Represent No result
        /// </summary>
        No
    }
}
