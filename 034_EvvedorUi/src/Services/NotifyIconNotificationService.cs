/*
 * Shows tray balloon notifications through a NotifyIcon supplied by the caller, which this class
 * neither creates nor disposes.
 */
using global::Evvedor.Ui.Services;
using System;
using System.Windows;
using System.Windows.Threading;
using System.Windows.Forms;

namespace Evvedor.Ui.Services
{
    public class NotifyIconNotificationService
    {
        private readonly NotifyIcon _notifyIcon;

        public NotifyIconNotificationService(NotifyIcon _notifyIcon)
        {
            this._notifyIcon = _notifyIcon;
            // The click handler stays attached for the service's lifetime and is never detached.
            this._notifyIcon.BalloonTipClicked += NotifyIcon_BalloonTipClicked;
        }

        /// <summary>
        /// ShowBalloonTip takes the timeout in milliseconds.
        /// </summary>
        public void Notify(string title, string message, int timeout, System.Windows.Forms.ToolTipIcon icon)
        {
            _notifyIcon.ShowBalloonTip(timeout, title, message, icon);
        }


        private void NotifyIcon_BalloonTipClicked(object sender, EventArgs e)
        {
        }
    }
}
