/*
 * Progress view for an interactive run. Setup code calls UpdateProgress repeatedly and then
 * Finished; the Finish button writes whether a restart is needed into engineStatus and closes the
 * window. Cancel raises the Cancel event once and disables the button. Every UI change is queued
 * on the dispatcher except SetMessage, which must be called on the UI thread.
 */
using System;
using System.Windows.Controls;
using JALBERIO.Setup.Stick.Properties;
using System.Windows;
using System.Windows.Media;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;

namespace JALBERIO.Setup.Stick.UI.Views
{
    public partial class ProgressView : UserControl, IProgressView
    {
        private readonly IEngineStatus engineStatus;
        /// <summary>
        /// Set by Finished and read by the Finish button to allow a restart.
        /// </summary>
        private bool needsRestart = false;

        /// <summary>
        /// Reflects and drives the cancel button's visibility; false collapses it rather than
        /// hiding it.
        /// </summary>
        public bool CanCancel
        {
            get { return btnCancel.Visibility == Visibility.Visible;}
            set { btnCancel.Visibility = value ? Visibility.Visible : Visibility.Collapsed;}
        }

        public event EventHandler Cancel;

        public ProgressView(IEngineStatus engineStatus)
        {
            this.engineStatus = engineStatus;
            InitializeComponent();
        }

        public void UpdateProgress(int numberOfSteps, int stepNumber, double percentComplete, string progressMessage, bool isRollback)
        {
            Dispatcher.BeginInvoke(new Action(() =>
            {
                // Runs with fewer than four steps, e.g. three, disable and collapse cancel; a
                // later CanCancel = true only restores visibility, because IsEnabled stays false.
                if (numberOfSteps < 4)
                {
                    btnCancel.IsEnabled = false;
                    btnCancel.Visibility = Visibility.Collapsed;
                }
                if (isRollback)
                {
                    progressBar.IsIndeterminate = true;
                    lblProgressMessage.Text = Properties.Resources.RollingBack;
                }
                else
                {
                    progressBar.Value = percentComplete;
                    lblProgressMessage.Text = string.Format(Properties.Resources.StepXofY, stepNumber.ToString(), numberOfSteps.ToString()) + ": " + progressMessage;
                }
            }));
        }

        /// <summary>
        /// Disabling the button before the Cancel event is raised means a second click cannot raise
        /// it again.
        /// </summary>
        private void BtnCancel_Click(object sender, RoutedEventArgs e)
        {
            Dispatcher.BeginInvoke(new Action(() =>
            {
                btnCancel.IsEnabled = false;
                btnCancel.Content = Properties.Resources.Cancelling;
                Cancel?.Invoke(this, EventArgs.Empty);
            }));
        }

        public void Finished(RestartRequireState restartRequired, string message)
        {
            // Any state other than NoRestart counts as needing a restart, and this is recorded
            // before the UI update is queued.
            needsRestart = restartRequired != RestartRequireState.NoRestart;
            
            Dispatcher.BeginInvoke(new Action(() =>
            {
                // When a restart is already under way, the message is shown in bold red and the
                // bar is not forced to 100.
                if(restartRequired == RestartRequireState.RestartInitiated)
                {
                    lblProgressMessage.Foreground = new SolidColorBrush(Colors.Red);
                    lblProgressMessage.FontWeight = FontWeights.Bold;
                }
                else
                {
                    progressBar.Value = 100;
                }
                btnCancel.Visibility = Visibility.Collapsed;
                lblProgressMessage.Text = message;
                btnFinish.Visibility = Visibility.Visible;
                progressBar.IsIndeterminate = false;
                // The button reads RestartNow whenever needsRestart is true, and Finish otherwise.
                btnFinish.Content = needsRestart ? Properties.Resources.RestartNow : Properties.Resources.Finish;
            }));
        }

        private void BtnFinish_Click(object sender, RoutedEventArgs e)
        {
            // A restart is allowed only when Finished reported that one is needed.
            engineStatus.IsRestartAllowed = needsRestart;

            Window.GetWindow(this)?.Close();
        }

        /// <summary>
        /// Headers are ignored by this view.
        /// </summary>
        public void SetHeader(UserControl element)
        {
        }

        public void SetMessage(string message)
        {
            lblMessage.Text = message;
        }
    }
}
