namespace Evvedor.Ui.ViewModel
{
    /// <summary>
    /// Choice returned by the offline deactivation confirmation dialog.
    /// </summary>
    public enum DeactivateOfflineSelectionDialogResult
    {
        /// <summary>
        /// Proceed with the deactivation
        /// </summary>
        Proceed,

        /// <summary>
        /// Cancel the deactivation
        /// </summary>
        Cancel
    }
}
