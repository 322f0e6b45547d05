/*
 * Shows import progress for an Importer and lets the user close the window when the import
 * finishes. The constructor subscribes to Finished. The handlers update the UI through the
 * dispatcher because Importer raises its events on the import thread that Controller starts.
 */
using System;
using System.Windows;
using System.Windows.Controls;

namespace PackageImporter
{
    /// <summary>
    /// Interaction logic for PackageImportControl.xaml
    /// </summary>
    public partial class PackageImportControl : UserControl
    {
        private Log log;
        private Importer importer;

        public PackageImportControl(Log log, Importer importer)
        {
            InitializeComponent();
            this.log = log;
            this.importer = importer;

            // Controller creates this control before it starts the import thread, so the
            // subscription is in place before Finished can be raised.
            importer.Finished += Importer_Finished;
        }

        private void Importer_Finished(object sender, FinishedEventArgs e)
        {
            this.Dispatcher.BeginInvoke(new Action(() =>
            {
                // Set progress bar to 100, stop indeterminate progress
                progressBar.Value = 100;
                // Turning off indeterminate mode makes the bar show its actual value of 100.
                progressBar.IsIndeterminate = false;
                // Show the finish import button
                btnFinish.Visibility = Visibility.Visible;
                lblProgressMessage.Text = $"Finished importing {e.PackageFileName}";
                // The text that is logged is the text just shown, so the log and the screen agree.
                log.LogMessage(lblProgressMessage.Text);
            }));
        }

        private void Importer_Progress(object sender, ProgressEventArgs e)
        {
            this.Dispatcher.BeginInvoke(new Action(() =>
            {
                // Update the progress bar
                progressBar.Value = e.Progress;
                // Any progress value switches the bar from its indeterminate animation to a
                // determinate fill.
                progressBar.IsIndeterminate = false;
            }));
        }

        private void Importer_ProgressMessage(object sender, MessageEventArgs e)
        {
            this.Dispatcher.BeginInvoke(new Action(() =>
            {
                // Show the progress message
                lblProgressMessage.Text = e.Message;
            }));
        }

        private void BtnFinish_Click(object sender, RoutedEventArgs e)
        {
            // Closes whichever window hosts this control.
            Window.GetWindow(this).Close();
        }
    }
}
