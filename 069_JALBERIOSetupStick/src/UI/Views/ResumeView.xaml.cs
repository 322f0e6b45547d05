/*
 * Starts the install strategy once the view has loaded. It can first wait on a background thread
 * for a local SQL Server service to come up. The second constructor looks up the named local
 * instance, works out its Windows service name and turns on the wait only when that service
 * exists. When the wait finishes, whether or not it succeeded, the strategy runs the same launch
 * action; a timeout is only logged.
 */
namespace JALBERIO.Setup.Stick.UI.Views
{
    using Strategies;
    using System;
    using System.Linq;
    using System.ServiceProcess;
    using System.Threading;
    using System.Windows;
    using System.Windows.Controls;
    using SQL;
    using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;

    /// <summary>
    /// Interaction logic for ResumeView.xaml
    /// </summary>
    public partial class ResumeView : UserControl
    {
        private ILog log;
        private ViewStrategyBase strategy;
        private SqlServiceWait sqlServiceWait;
        private bool waitForSqlService;
        private LaunchAction action;

        public ResumeView(ILog log, ViewStrategyBase strategy, LaunchAction action)
        {
            InitializeComponent();
            this.log = log;
            this.strategy = strategy;
            this.action = action;
            this.Loaded += View_Loaded;
        }
        public ResumeView(ILog log, ViewStrategyBase strategy, LaunchAction action, string sqlServer)
        {
            InitializeComponent();
            this.log = log;
            this.strategy = strategy;
            this.action = action;
            this.Loaded += View_Loaded;

            // A null or empty server name skips the wait, so this constructor then behaves like
            // the first one.
            if (sqlServer != null && sqlServer.Length >0)
            {
                var Detector = new SqlServerDetector(log);
                var sqlInstances = Detector.DetermineLocalSqlServerInstances().Where(x => x.InstanceName == sqlServer);
                if (sqlInstances.Any())
                {
                    string sqlServiceName = string.Empty;
                    string defaultServiceName = "MSSQLSERVER";

                    try
                    {
                        // "HOST\NAME" gives "NAME"; a name with no backslash throws on index 1 and
                        // falls back to the default instance.
                        sqlServiceName = sqlServer.Split(new char[] { '\\' })[1];
                    }
                    catch
                    {
                        sqlServiceName = defaultServiceName;
                    }

                    // Named instances run as services called MSSQL$ plus the instance name, so
                    // "NAME" becomes "MSSQL$NAME"; the default instance keeps MSSQLSERVER.
                    if (sqlServiceName != defaultServiceName)
                    {
                        sqlServiceName = "MSSQL$" + sqlServiceName;
                    }

                    // If no such service is installed, waitForSqlService stays false and the
                    // strategy runs at once when the view loads.
                    if (ServiceController.GetServices().Any(x => x.ServiceName == sqlServiceName))
                    {
                        ServiceController sqlService = ServiceController.GetServices().First(x => x.ServiceName == sqlServiceName);
                        sqlServiceWait = new SqlServiceWait(sqlService);

                        waitForSqlService = true;
                        label.Content = Properties.Resources.WaitingForService + " '" + sqlService.DisplayName + "'";
                    }
                }
            }
        }

        private void StartSqlServiceWait()
        {
            // The handler is attached before the thread starts, so a quick finish is not missed.
            sqlServiceWait.Finished += SqlServiceWait_Finished;
            Thread thread = new Thread(SqlServiceWaitThread);
            // The wait runs on its own single-threaded-apartment thread, so the UI thread is not
            // blocked.
            thread.SetApartmentState(ApartmentState.STA);
            thread.Start();
        }

        private void SqlServiceWaitThread()
        {
            sqlServiceWait.WaitForSqlService();
        }

        /// <summary>
        /// Execution goes ahead even after a timeout; the failure only reaches the log.
        /// </summary>
        private void SqlServiceWait_Finished(object sender, WaitForSqlServiceEventArgs e)
        {
            if (!e.Successful)
            {
                log.LogMessage(Properties.Resources.SqlServiceStartTimeout + " '" + e.ServiceDisplayName + "'.");
            }
            strategy.Execute(action);
        }

        private void View_Loaded(object sender, RoutedEventArgs e)
        {
            if (waitForSqlService)
            {
                StartSqlServiceWait();
            }
            else
            {
                strategy.Execute(action);
            }
        }
    }
}
