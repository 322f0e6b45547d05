/*
 * Shows an error text and lets the user open the log file by clicking a label. The two
 * constructors that take a log path store it for the click handler, while the message-only
 * constructor hides the log label because there is no log to open.
 */
using System;
using System.Diagnostics;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace PackageImporter
{
    /// <summary>
    /// Interaction logic for ExceptionView.xaml
    /// </summary>
    public partial class ExceptionView : UserControl
    {
        private string logFile = string.Empty;

        public ExceptionView(string logFile, string message)
        {
            InitializeComponent();
            this.logFile = logFile;
            ShowException(message);
        }

        public ExceptionView(string logFile, Exception e)
        {
            InitializeComponent();
            this.logFile = logFile;
            ShowException(e.Message + "\n" + e.StackTrace);
        }

        public ExceptionView(string message)
        {
            InitializeComponent();
            ShowException(message);
            lblLog.Visibility = Visibility.Hidden;
        }

        private void ShowException(string message)
        {
            // The text is set through the dispatcher queue, so this works whether it is called
            // during construction or from a handler on another thread.
            this.Dispatcher.BeginInvoke(new Action(() =>
            {
                // Show the message
                txtDetails.Text = message;
            }));
        }

        private void LblLog_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            try
            {
                // An empty path, as left by the message-only constructor, means there is nothing
                // to open.
                if (!string.IsNullOrEmpty(logFile))
                {
                    // Process.Start on a file path opens it in the shell's associated program; the
                    // empty catch below means a failed open does nothing instead of raising.
                    Process.Start(logFile);
                }
            }
            catch
            { }
        }
    }
}
