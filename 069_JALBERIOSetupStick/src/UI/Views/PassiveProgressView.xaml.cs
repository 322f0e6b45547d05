/*
 * Shows install progress without any user interaction. Cancelling is switched off, progress
 * updates are queued onto the UI thread, and the hosting window closes as soon as the install
 * reports it has finished. Each update either turns the bar indeterminate for a rollback or sets
 * the percentage and a "step X of Y" label with a shortened message.
 */
namespace JALBERIO.Setup.Stick.UI.Views
{
    using Properties;
    using System;
    using System.Linq;
    using System.Windows;
    using System.Windows.Controls;

    /// <summary>
    /// Interaction logic for PassiveProgressView.xaml
    /// </summary>
    public partial class PassiveProgressView : UserControl, IProgressView
    {
        public PassiveProgressView()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Always reports false and ignores assignments, so callers cannot turn cancelling on in
        /// this view.
        /// </summary>
        public bool CanCancel
        {
            get
            {
                return false;
            }
            set { }
        }

        /// <summary>
        /// Handlers are discarded when added, so nothing subscribed here is ever raised.
        /// </summary>
        public event EventHandler Cancel
        {
            add { }
            remove { }
        }

        /// <summary>
        /// Closes the containing window through the dispatcher; the restart state and the message
        /// are not shown.
        /// </summary>
        public void Finished(RestartRequireState restartRequired, string message)
        {
            Dispatcher.BeginInvoke(new Action(() =>
            {
                Window.GetWindow(this).Close();
            }));
        }

        public void SetHeader(UserControl element) { }

        public void UpdateProgress(int numberOfSteps, int stepNumber, double percentComplete, string progressMessage, bool isRollback)
        {
            Dispatcher.BeginInvoke(new Action(() =>
            {
                if (isRollback)
                {
                    progressBar.IsIndeterminate = true;
                    this.lblProgressMessage.Content = Properties.Resources.RollingBack;
                }
                else
                {
                    // Messages over 70 characters keep their first 66 and gain "...", so an
                    // 80-character message becomes 69 characters.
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
    }
}
