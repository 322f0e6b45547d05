/*
 * Shows install progress with an optional Cancel button and, at the end, a Finish or Restart Now
 * button. UpdateProgress and Finished queue their UI work on the dispatcher, so they can be called
 * from any thread. Finished records the restart state, which the Finish click then uses to decide
 * whether to reboot. Clicking Cancel disables the button and raises Cancel for the owner to
 * handle.
 */
namespace JALBERIO.Setup.Stick.UI.Views
{
    using Properties;
    using System;
    using System.Diagnostics;
    using System.Linq;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Media;

    /// <summary>
    /// Interaction logic for ProgressView.xaml
    /// </summary>
    public partial class ProgressView : UserControl, IProgressView
    {
        /// <summary>
        /// Set by Finished and read by BtnFinish_Click.
        /// </summary>
        private RestartRequireState restartRequired;

        /// <summary>
        /// The Cancel button's visibility doubles as the flag; setting false collapses the button.
        /// </summary>
        public bool CanCancel
        {
            get
            {
                return btnCancel.Visibility == Visibility.Visible;
            }
            set
            {
                btnCancel.Visibility = value ? Visibility.Visible : Visibility.Collapsed;
            }
        }

        public event EventHandler Cancel;

        public ProgressView(string BundleName)
        {
            InitializeComponent();
        }

        public void UpdateProgress(int numberOfSteps, int stepNumber, double percentComplete, string progressMessage, bool isRollback)
        {
            Dispatcher.BeginInvoke(new Action(() =>
            {
                // With fewer than four steps the Cancel button is hidden but keeps its layout
                // space, because it is set to Hidden rather than Collapsed.
                if (numberOfSteps < 4)
                {
                    btnCancel.IsEnabled = false;
                    btnCancel.Visibility = Visibility.Hidden;
                }

                if (isRollback)
                {
                    progressBar.IsIndeterminate = true;
                    this.lblProgressMessage.Content = Properties.Resources.RollingBack;
                }
                else
                {
                    // Long messages are cut to 66 characters plus "...", so a 100-character
                    // message becomes 69 characters.
                    if (progressMessage.Length > 70)
                    {
                        progressMessage = new string(progressMessage.Take(66).ToArray()) + "...";
                    }

                    progressBar.Value = percentComplete;
                    string progressLabel = string.Format(Properties.Resources.StepXofY, stepNumber.ToString(), numberOfSteps.ToString());
                    this.lblProgressMessage.Content = progressLabel + ": " + progressMessage;
                }
            }));
        }

        private void BtnCancel_Click(object sender, RoutedEventArgs e)
        {
            Dispatcher.BeginInvoke(new Action(() =>
            {
                // Disabling the button first stops repeated clicks from raising Cancel again while
                // the request is pending.
                btnCancel.IsEnabled = false;
                btnCancel.Content = Properties.Resources.Cancelling;
                Cancel(this, EventArgs.Empty);
            }));
        }

        public void Finished(RestartRequireState restartRequired, string message)
        {
            // Stored before the work is queued, so a later Finish click sees the final state.
            this.restartRequired = restartRequired;
            Dispatcher.BeginInvoke(new Action(() =>
            {
                // A restart that has already started shows the message in bold red and leaves the
                // bar where it was; any other state fills the bar to 100.
                if (restartRequired == RestartRequireState.RestartInitiated)
                {
                    this.lblProgressMessage.Foreground = new SolidColorBrush(Colors.Red);
                    this.lblProgressMessage.FontWeight = FontWeights.Bold;
                }
                else
                {
                    progressBar.Value = 100;
                }
                btnCancel.Visibility = Visibility.Hidden;
                this.lblProgressMessage.Content = message;
                btnFinish.Visibility = Visibility.Visible;
                progressBar.IsIndeterminate = false;
                // Only NoRestart gets the Finish caption; every other state offers Restart Now.
                btnFinish.Content = restartRequired == RestartRequireState.NoRestart ? Properties.Resources.Finish : Properties.Resources.RestartNow;
            }));
        }

        private void BtnFinish_Click(object sender, RoutedEventArgs e)
        {
            // For any state other than NoRestart, runs shutdown.exe with -r -t 0, which restarts
            // the machine immediately, and then closes the window.
            if (restartRequired != RestartRequireState.NoRestart)
            {
                var pInfo = new ProcessStartInfo("shutdown.exe", "-r -t 0")
                {
                    CreateNoWindow = true,
                    UseShellExecute = false
                };
                Process.Start(pInfo);
            }
            Window.GetWindow(this).Close();
        }

        public void SetHeader(UserControl element)
        {
        }
    }
}
