using System.Collections.Generic;

namespace Evvedor.Ui.ViewModel
{
    /// <summary>
    /// A notification with one message per licence or file.
    /// </summary>
    public class NotificationListDialogViewModel : NotificationDialogViewModel
    {
        public NotificationListDialogViewModel(string dialogTitle, IDictionary<string, string> messages)
            : base(dialogTitle, string.Empty, UiHelper.DialogType.Info)
        {
            this.Messages = messages;
        }

        public IDictionary<string, string> Messages { get; }
    }
}
