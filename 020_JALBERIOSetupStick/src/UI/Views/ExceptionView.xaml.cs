/*
 * Error page that lists exception messages as bullets and offers a link to an HTML copy of the
 * setup log, hiding that link when the bundle log file is absent.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace JALBERIO.Setup.Stick.UI.Views
{
    /// <summary>
    /// Interaction logic for ExceptionView.xaml
    /// </summary>
    public partial class ExceptionView : UserControl, IExceptionView
    {
        private ILog bundleLog;
        
        public ExceptionView(ILog bundleLog)
        {
            InitializeComponent();
            // A hidden label stays in the layout, so the page keeps its shape without the log
            // link.
            if (bundleLog.BundleLog == null || !bundleLog.BundleLog.Exists)
            {
                lblLog.Visibility = Visibility.Hidden;
            }

            this.bundleLog = bundleLog;
        }

        private void BtnClose_Click(object sender, RoutedEventArgs e)
        {
            Window.GetWindow(this)?.Close();
        }

        /// <summary>
        /// Messages are appended to any text already shown; each becomes a bullet followed by a
        /// blank line.
        /// </summary>
        public void SetMessages(string[] exceptionMessages)
        {
            this.Dispatcher.BeginInvoke(new Action(() =>
            {
                foreach (var message in exceptionMessages)
                {
                    txtDetails.Text += $"• {message}{Environment.NewLine}{Environment.NewLine}";
                }
            }),
            null);
        }

        private void LblLog_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // "Setup.log" becomes "Setup", so the page opened is Setup.html in local application
            // data; every ".log" in the name is removed.
            string setupStickLogLink = this.bundleLog.BundleLog.Name.Replace(".log", "");
            try
            {
                System.Diagnostics.Process.Start(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\\" + setupStickLogLink + ".html");
            }
            catch (System.ComponentModel.Win32Exception win32Exception)
            {
                // A failure to open the file is only logged and the page stays open.
                this.bundleLog.LogException(win32Exception);                
            }
        }
    }
}
