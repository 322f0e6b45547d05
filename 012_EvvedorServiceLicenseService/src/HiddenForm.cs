/*
 * Keeps culture and time zone data current after the system clock changes: the minimized,
 * borderless form subscribes to SystemEvents.TimeChanged when loaded, clears both caches on each
 * change, and unsubscribes when closing.
 */
namespace Evvedor.Service.LicenseService
{
    using global::System;
    using global::System.Threading;
    using global::System.Windows.Forms;

    using Microsoft.Win32;

    public class HiddenForm : Form
    {
        public HiddenForm()
        {
            this.InitializeComponent();
        }
        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
        }

        private void HiddenFormLoad(object sender, EventArgs e)
        {
            SystemEvents.TimeChanged += this.SystemEventsTimeChanged;
        }

        private void HiddenFormClosing(object sender, FormClosingEventArgs e)
        {
            // SystemEvents holds a static reference to the handler, so unsubscribing lets the
            // closed form be collected.
            SystemEvents.TimeChanged -= this.SystemEventsTimeChanged;
        }

        private void SystemEventsTimeChanged(object sender, EventArgs e)
        {
            System.Globalization.CultureInfo.CurrentCulture.ClearCachedData();
            TimeZoneInfo.ClearCachedData();
        }

        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // HiddenForm
            // 
            this.AutoScaleMode = AutoScaleMode.Font;
            this.FormBorderStyle = FormBorderStyle.None;
            this.Name = "JalberioLicenseServiceHiddenForm";
            this.Text = "JalberioLicenseServiceHiddenForm";
            this.WindowState = FormWindowState.Minimized;
            this.Load += this.HiddenFormLoad;
            this.FormClosing += this.HiddenFormClosing;
            this.ResumeLayout(false);

        }
    }
}
