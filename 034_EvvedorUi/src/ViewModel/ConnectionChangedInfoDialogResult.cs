namespace Evvedor.Ui.ViewModel
{
    /// <summary>
    /// The possible result for changing proxy credentials
    /// </summary>
    public enum ConnectionChangedInfoDialogResult
    {
        /// <summary>
        /// Represents Ok/Yes result
        /// </summary>
        Yes,

        /// <summary>
        /// Represents No result
        /// </summary>
        No
    }
}
