using System.Linq;

namespace Evvedor.Ui.ViewModel
{
    /// <summary>
    /// The possible result for the update error details dialog box
    /// </summary>
    public enum UpdateErrorDetailsDialogResult
    {
        /// <summary>
        /// Represents "Retrieve from server" result
        /// </summary>
        Retrieve,

        /// <summary>
        /// Represent "Close" result
        /// </summary>
        Close,
    }
}
