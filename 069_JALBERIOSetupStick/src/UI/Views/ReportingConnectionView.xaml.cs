/*
 * Collects the SQL connection details for installing the reporting component on the local SSRS
 * instance and checks them before the wizard moves on. The constructor lists the SQL instances,
 * preselects one and picks an SSRS instance. If none is usable, it hides the input controls, shows
 * the reason and lets IsValid pass without checks. Otherwise IsValid reads the form into the
 * model, requires credentials and an archive database name, then runs the server checks and the
 * model's own validation, stopping at the first failure and showing its message.
 */
namespace JALBERIO.Setup.Stick.UI.Views
{
    using Models;
    using Properties;
    using SQL;
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Windows.Controls;
    using System.Windows.Data;
    using Validation;

    /// <summary>
    /// Interaction logic for ReportingConnectionView.xaml
    /// </summary>
    public partial class ReportingConnectionView : UserControl, IViewWithModel<MarsConnectionModel>
    {
        private ILog log;
        private ISqlServerConnector conn;
        private string[] sqlInstances;
        private SqlVersionCompare supportedSql;
        /// <summary>
        /// Cleared when no suitable configured SSRS instance exists; IsValid then skips all checks.
        /// </summary>
        private bool reportingCanBeInstalled = true;

        public ReportingConnectionView(ILog log, IEnvironment environment, string[] sqlInstances, ISqlServerConnector conn, SqlVersionCompare supportedSql)
        {
            InitializeComponent();
            this.log = log;
            this.sqlInstances = sqlInstances;
            this.conn = conn;
            this.supportedSql = supportedSql;
            Model = new MarsConnectionModel();

            cmbServerName.SetBinding(ComboBox.ItemsSourceProperty, new Binding
            {
                Source = sqlInstances
            });

            // A single instance is preselected; otherwise "localhost" is picked when it is listed,
            // and if it is not, nothing is selected.
            if (sqlInstances.Length == 1)
            {
                cmbServerName.SelectedIndex = 0;
            }
            else if (sqlInstances.Contains("localhost"))
            {
                cmbServerName.SelectedIndex = cmbServerName.Items.IndexOf("localhost");
            }

            var ssrsInstances = environment.LocalSsrsInstances;
            // Fails when there is no instance, or when there are several and none is the default
            // MSSQLSERVER; a single non-default instance is accepted. For example
            // {"MSSQLSERVER","X"} passes, {"X","Y"} fails and {"X"} passes.
            if (!ssrsInstances.Any() || ssrsInstances.Count() > 1 && !ssrsInstances.Any(x => x.InstanceName == "MSSQLSERVER"))
            {
                reportingCanBeInstalled = false;
                this.stkControls.Visibility = System.Windows.Visibility.Hidden;
                SetValidationMessage(Properties.Resources.CouldNotFindDefaultSsrs);
                return;
            }

            // Sorting on the name test puts MSSQLSERVER first when it is present; otherwise the
            // only instance is used.
            var ssrsInstance = ssrsInstances.OrderByDescending(x => x.InstanceName == "MSSQLSERVER").First();
            // Only an instance known to be configured is stored in the model; a null or false flag
            // falls through to the not-configured message below.
            if (ssrsInstance.IsSsrsConfigured != null)
            {
                if (ssrsInstance.IsSsrsConfigured.Value)
                {
                    Model.SsrsInstance = ssrsInstance;
                    return;
                }
            }

            reportingCanBeInstalled = false;
            this.stkControls.Visibility = System.Windows.Visibility.Hidden;
            SetValidationMessage(Properties.Resources.SsrsNotConfigured);
        }

        public MarsConnectionModel Model
        {
            get;
            set;
        }

        public bool IsValid()
        {
            // When reporting cannot be installed, the page counts as valid so the wizard can
            // continue.
            if (!reportingCanBeInstalled)
            {
                return true;
            }

            SetValidationMessage(string.Empty);
            Model.InstallMars = chkMars.IsChecked.Value;

            // Leaving the reporting option unchecked needs no connection details.
            if (!Model.InstallMars)
            {
                return true;
            }

            // SQL authentication needs both a username and a password; Windows authentication uses
            // only the server name.
            if (chkWindows.IsChecked.Value == false)
            {
                if (string.IsNullOrWhiteSpace(txtUsername.Text) || string.IsNullOrWhiteSpace(txtPassword.Password))
                {
                    SetValidationMessage(Properties.Resources.EnterSqlCredentials);
                    return false;
                }
            }

            Model.Credential = chkWindows.IsChecked.Value ?
                new SqlCredential(cmbServerName.Text) :
                new SqlCredential(cmbServerName.Text, txtUsername.Text, txtPassword.Password);

            if (Model.InstallMars)
            {
                if (string.IsNullOrWhiteSpace(txtSctArchiveDb.Text))
                {
                    SetValidationMessage(Properties.Resources.EnterSctArchiveName);
                    return false;
                }
            }

            // The name must be in the model before CanConnectDatabase runs, because that method
            // looks the database up by it.
            Model.SctArchiveDatabase = txtSctArchiveDb.Text;

            if (!CanConnectDatabase())
            {
                return false;
            }

            // Runs after the server checks; only the message of the first failed result is shown.
            var result = Model.TryValidate();
            if (!result.IsSuccess)
            {
                SetValidationMessage(result.Results.OfType<FailedResult>().First().Message);
                return false;
            }

            return true;
        }

        /// <summary>
        /// Checks, in this order, that the server can be reached, the login is sysadmin, mixed-mode
        /// authentication is on, instance details can be read, the version is supported and the
        /// archive database exists. The first failing check sets its message and returns false, so
        /// the later checks do not run; most results are also logged.
        /// </summary>
        private bool CanConnectDatabase()
        {
            log.LogMessage(string.Format("SQL Instance: {0} Uses Windows authentication: {1}", cmbServerName.Text, chkWindows.IsChecked.Value));

            bool canConnect = conn.TestConnection(Model.Credential);
            log.LogMessage("Testing database connection. Result: " + canConnect.ToString());
            if (!canConnect)
            {
                SetValidationMessage(Properties.Resources.SqlConnectionError);
                return false;
            }

            bool isSysadmin = conn.IsUserAdmin(Model.Credential);
            log.LogMessage("Checking if user is a member of the sysadmin role. Result: " + isSysadmin.ToString());
            if (!isSysadmin)
            {
                SetValidationMessage(Properties.Resources.SqlUserMustBeSysadmin);
                return false;
            }

            bool isMixedMode = conn.IsMixedMode(Model.Credential);
            log.LogMessage("Checking if the SQL instance has mixed mode enabled Result: " + isMixedMode.ToString());
            if (!isMixedMode)
            {
                SetValidationMessage(Properties.Resources.SqlAuthDisabled);
                return false;
            }

            var instance = conn.GetInstanceInfo(Model.Credential);
            if (instance == null)
            {
                SetValidationMessage(Properties.Resources.SqlInstanceNull);
                return false;
            }

            // The Key holds the message that is shown when Value reports the version as
            // unsupported.
            KeyValuePair<string, bool> isSqlSupported = supportedSql.IsVersionSupported(instance);
            if (!isSqlSupported.Value)
            {
                SetValidationMessage(isSqlSupported.Key);
                return false;
            }

            var sctDbExists = conn.DatabaseExists(Model.SctArchiveDatabase, Model.Credential);
            log.LogMessage("Checking to see if the '" + Model.SctArchiveDatabase + "' database exists. ServerName: " + Model.Credential.ServerName + " Uses Windows authentication: " + Model.Credential.UseWindowsAuth.ToString() + " Result: " + sctDbExists.ToString());
            if (!sctDbExists)
            {
                string errorMessage = (Properties.Resources.SctArchiveNotFound);
                log.LogMessage(errorMessage);
                SetValidationMessage(errorMessage);
                return false;
            }

            return true;
        }

        public void SetValidationMessage(string message)
        {
            tbkValidationMessage.Text = message;
        }
    }
}
