/*
 * Hosts one page at a time in a stack panel and starts the application. The constructor refuses a
 * second instance, detected by process name; otherwise it creates the log and the controller, and
 * the controller picks the first page. SetView is how pages change, and because it queues work on
 * the UI dispatcher, it can be called from any thread.
 */
using System;
using System.Diagnostics;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace PackageImporter
{
    /// <summary>
    /// Handles the main UI logic for the package importer
    /// </summary>
    public partial class MainWindow : Window
    {
        private Log log;
        private Controller controller;

        public MainWindow()
        {
            InitializeComponent();
            Process[] Processes = Process.GetProcessesByName(Process.GetCurrentProcess().ProcessName);
            // The current process is counted too, so more than one match means another instance is
            // already running.
            if (Processes.Count() > 1)
            {
                SetView(new ExceptionView("An existing instance of the Package Importer is already running. Please close this instance."));
                // Returning here leaves log and controller null, which is why SetView and the
                // close handler check log before logging.
                return;
            }
            log = new Log();
            controller = new Controller(log, this);
        }

        public void SetView(UserControl usercontrol)
        {
            this.Dispatcher.BeginInvoke(new System.Action(() =>
            {
                if (log != null)
                {
                    log.LogMessage("Setting view to: " + usercontrol.GetType().Name);
                }
                // Clearing first keeps exactly one page visible.
                stkPages.Children.Clear();
                stkPages.Children.Add(usercontrol);
            }));
        }

        private void lblTitle_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            this.Dispatcher.BeginInvoke(new System.Action(() =>
            {
                DragMove();
            }));
        }

        private void btnMinimize_Click(object sender, RoutedEventArgs e)
        {
            this.Dispatcher.BeginInvoke(new System.Action(() =>
            {
                WindowState = WindowState.Minimized;
            }));
        }

        private void btnClose_Click(object sender, RoutedEventArgs e)
        {
            this.Dispatcher.BeginInvoke(new System.Action(() =>
            {
                if (log != null)
                {
                    log.LogMessage("user closed window");
                }
                Close();
            }));
        }
    }
}
