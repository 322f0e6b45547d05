namespace Evvedor.Ui.ViewModel
{
    /// <summary>
    /// Choice returned by the online deactivation confirmation dialog.
    /// </summary>
    public enum DeactivateOnlineSelectionDialogResult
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
