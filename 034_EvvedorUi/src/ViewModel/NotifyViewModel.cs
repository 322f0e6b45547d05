/*
 * Exposes one bindable command that wraps the given tray NotifyIcon.
 */
using System.Windows.Input;
using Notify = System.Windows.Forms;
using Evvedor.Ui.Commands;

namespace Evvedor.Ui.ViewModel
{
    public class NotifyViewModel : ViewModelBase
    {
        public ICommand NotifyCommand
        {
            get;
            private set;
        }

        public NotifyViewModel(Notify.NotifyIcon notifyIcon)
        {
            this.NotifyCommand = new NotifyCommand(notifyIcon);
        }
    }
}
