/*
 * Progress view for passive mode. It shows progress without cancel or finish controls and closes
 * its window as soon as the run is reported finished.
 */
using System;
using System.Windows.Controls;
using JALBERIO.Setup.Stick.Properties;
using System.Windows;

namespace JALBERIO.Setup.Stick.UI.Views
{
    public partial class PassiveProgressView : UserControl, IProgressView
    {
        #region Constructor
        public PassiveProgressView()
        {
            InitializeComponent();
        }
        #endregion

        #region Methods
        /// <summary>
        /// Always false; values assigned to it are discarded.
        /// </summary>
        public bool CanCancel
        {
            get { return false; }
            set { }
        }

        /// <summary>
        /// Handlers are neither stored nor raised, so subscribers are never notified.
        /// </summary>
        public event EventHandler Cancel
        {
            add { }
            remove { }
        }

        /// <summary>
        /// The restart state and the message are ignored; only the window close is queued.
        /// </summary>
        public void Finished(RestartRequireState restartRequired, string message)
        {
            Dispatcher.BeginInvoke(new Action(() =>
            {
                //Close the window
                Window.GetWindow(this).Close();
            }));
        }

        public void SetHeader(UserControl element) {}

        public void UpdateProgress(int numberOfSteps, int stepNumber, double percentComplete, string progressMessage, bool isRollback)
        {
            Dispatcher.BeginInvoke(new Action(() =>
            {
                // During rollback the bar switches to indeterminate mode because percentComplete
                // is not shown.
                if (isRollback)
                {
                    progressBar.IsIndeterminate = true;
                    lblProgressMessage.Text = Properties.Resources.RollingBack;
                }
                else
                {
                    progressBar.Value = percentComplete;
                    // The step numbers fill the StepXofY resource format, and ": " plus the
                    // progress text is appended.
                    lblProgressMessage.Text = string.Format(Properties.Resources.StepXofY, stepNumber.ToString(), numberOfSteps.ToString()) + ": " + progressMessage;
                }
            }));
        }

        public void SetMessage(string message)
        {
            // Sets the text directly rather than through the dispatcher, so it must be called on
            // the UI thread.
            lblMessage.Text = message;
        }
        #endregion
    }
}
