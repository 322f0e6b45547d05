using System.Windows.Forms;

namespace Evvedor.Ui.Commands
{
    /// <summary>
    /// Notify command class
    /// </summary>
    public class NotifyCommand : BaseCommand
    {
        /// <summary>
        /// Instance of the notify icon, used for showing popups
        /// </summary>
        private readonly NotifyIcon _notifyIcon;

        /// <summary>
        /// Constructor takes notifyicon
        /// </summary>
        /// <param name="notifyIcon">notifyIcon</param>
        public NotifyCommand(NotifyIcon notifyIcon)
        {
            // A null icon is stored as is and only fails when Execute runs.
            this._notifyIcon = notifyIcon;
        }

        /// <summary>
        /// Executes the command and shows the popups
        /// </summary>
        /// <param name="parameter">parameter</param>
        public override void Execute(object parameter)
        {
            // The parameter is ignored. 3000 is the timeout in milliseconds, which Windows may
            // replace with its own notification duration.
            this._notifyIcon.ShowBalloonTip(3000, "Software Manager", "License Activation has been completed,Please check License Tab for more details.", ToolTipIcon.Info);
        }
    }
}
