/*
 * Shows a waiting view when setup resumes, then hands control to the strategy. On Loaded it calls
 * strategy.Execute with the stored launch action, either at once or, when the second constructor
 * found a matching local SQL Server service, after a background wait for that service finishes.
 * The wait path is chosen entirely in the constructor, before the view loads.
 */
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using JALBERIO.Setup.Stick.SQL;
using System;
using System.Linq;
using System.ServiceProcess;
using System.Threading;
using System.Windows;
using System.Windows.Controls;
using JALBERIO.Setup.Stick.Strategies;

namespace JALBERIO.Setup.Stick.UI.Views
{
    /// <summary>Procedural workflow resuming after reboot.</summary>
    public partial class ResumeView : UserControl, IView
    {
        private ILog log;
        private ViewStrategyBase strategy;
        /// <summary>
        /// Set together with waitForSqlService, and only when the named local service exists;
        /// View_Loaded reads the flag to pick the path.
        /// </summary>
        private SqlServiceWait sqlServiceWait;
        private bool waitForSqlService = false;
        private LaunchAction action;

        /// <summary>Procedural workflow resuming after reboot.</summary>
        public ResumeView(
            ILog log,
            ViewStrategyBase strategy,
            LaunchAction action)
        {
            InitializeComponent();
            this.log = log;
            this.strategy = strategy;
            this.action = action;
            this.Loaded += View_Loaded;
        }

        public ResumeView(
            ILog log,
            ViewStrategyBase strategy,
            LaunchAction action,
            string sqlServer)
        {
            InitializeComponent();
            this.log = log;
            this.strategy = strategy;
            this.action = action;
            this.Loaded += View_Loaded;

            // If SQL is local, wait for its service to start.
            if (!string.IsNullOrEmpty(sqlServer))
            {
                var detector = new SqlServerDetector(log);
                var localServers = detector.DetermineLocalSqlServerInstances();
                // Only instances this machine reports locally are waited for; a remote server name
                // gives no match, and Loaded runs the strategy at once.
                var hasMatch = localServers.Where(x => x.InstanceName == sqlServer).Any();

                if (hasMatch)
                {
                    const string Default = "MSSQLSERVER";
                    string sqlServiceName = string.Empty;

                    try
                    {
                        // For "HOST\SQLEXPRESS" this gives "SQLEXPRESS" and then the service name
                        // "MSSQL$SQLEXPRESS". A name with no backslash has no index 1, and the
                        // catch falls back to the default instance service name.
                        sqlServiceName = sqlServer.Split('\\')[1];
                    }
                    catch
                    {
                        sqlServiceName = Default;
                    }

                    if (sqlServiceName != Default)
                        sqlServiceName = $"MSSQL${sqlServiceName}";

                    // If no service has that name, the wait is skipped and the strategy runs as
                    // soon as the view loads.
                    if (ServiceController.GetServices().Any(x => x.ServiceName == sqlServiceName))
                    {
                        var match = ServiceController.GetServices().First(x => x.ServiceName == sqlServiceName);

                        sqlServiceWait = new SqlServiceWait(match);
                        waitForSqlService = true;
                        label.Content = $"{Properties.Resources.WaitingForService} '{match.DisplayName}'";
                    }
                }
            }
        }

        private void StartSqlServiceWait()
        {
            sqlServiceWait.Finished += SqlServiceWait_Finished;

            // The wait runs on its own STA thread, so WaitForSqlService does not run on the UI
            // thread.
            Thread thread = new Thread(new ThreadStart(SqlServiceWaitThread));
            thread.SetApartmentState(ApartmentState.STA);
            thread.Start();
        }

        private void SqlServiceWaitThread()
        {
            sqlServiceWait.WaitForSqlService();
        }

        private void SqlServiceWait_Finished(object sender, WaitForSqlServiceEventArgs e)
        {
            // A timeout is only logged, and the strategy still executes with the same action.
            if (!e.Successful)
                log.LogMessage($"{Properties.Resources.SqlServiceStartTimeout} '{e.ServiceDisplayName}'.");

            strategy.Execute(action);
        }

        private void View_Loaded(object sender, RoutedEventArgs e)
        {
            if (waitForSqlService)
            {
                StartSqlServiceWait();
                // Returning here leaves the strategy call to SqlServiceWait_Finished, so Execute
                // is not also called from this handler.
                return;
            }

            strategy.Execute(action);
        }
    }
}
