/*
 * Wizard page that collects a SQL Server connection, or, when no instance was detected, lets the
 * user choose between installing SQL Express and using another server through the split-install
 * checkbox. The constructor fills the server combo box from the detected instances, greys out
 * unsupported versions, preselects one and decides which panels are shown. IsValid does the work:
 * on the SQL Express path it only checks free disk space; otherwise it builds the SqlCredential
 * Model, validates it and runs the ordered server checks in CanConnectDatabase. Every failure is
 * reported through SetValidationMessage, and on success SetModelVariableSqlLocalDefault sets a
 * flag on Model, which IsValid assigns only on the connection path.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Drawing.Text;
using System.IO;
using System.Linq;
using System.ServiceProcess;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Media;
using JALBERIO.Setup.Stick.Models;
using JALBERIO.Setup.Stick.Properties;
using JALBERIO.Setup.Stick.SQL;
using SqlCredential = JALBERIO.Setup.Stick.SQL.SqlCredential;
using JALBERIO.Setup.Stick.Validation;
using Microsoft.Win32;

namespace JALBERIO.Setup.Stick.UI.Views
{
    /// <summary>
    /// Interaction logic for DatabaseConnectionView.xaml
    /// </summary>
    public partial class DatabaseConnectionView : UserControl, IViewWithModel<SqlCredential>, IViewWithValidation
    {
        private readonly ILog log;
        private readonly ISqlServerConnector conn;
        private readonly List<SqlServerInstance> sqlInstances;
        /// <summary>
        /// Optional checks: when false, CanConnectDatabase skips the TCP/IP and SQL Browser tests.
        /// </summary>
        private readonly bool tcpIpProtocolRequired = false;
        private readonly bool sqlBrowserServiceRequired = false;
        private IEnvironment environment;
        /// <summary>
        /// Its IsVersionSupported result gives a bool in Value and a message in Key, which is shown
        /// to the user when Value is false.
        /// </summary>
        private readonly SqlVersionCompare supportedSql;
        

        /// <summary>
        /// The split-install checkbox handlers are attached only when canInstallRemoteOrSqlExpress
        /// is true; otherwise its panel is collapsed and the checkbox keeps its XAML state.
        /// </summary>
        public DatabaseConnectionView(ILog log, List<SqlServerInstance> sqlInstances, ISqlServerConnector conn, bool CanEditServerName, bool tcpIpProtocolRequired, bool sqlBrowserServiceRequired, IEnvironment environment, SqlVersionCompare supportedSql, bool canInstallRemoteOrSqlExpress = false)
        {
            this.InitializeComponent();
            this.log =                              log;
            this.conn =                             conn;
            this.sqlInstances =                     sqlInstances;
            this.CanEditServerName =                CanEditServerName;
            this.tcpIpProtocolRequired =            tcpIpProtocolRequired;
            this.sqlBrowserServiceRequired =        sqlBrowserServiceRequired;
            this.environment =                      environment;
            this.supportedSql =                     supportedSql;

            // Each instance is wrapped in a ComboBoxItem holding a TextBlock so unsupported
            // versions can be greyed out; later code reads the instance name back from
            // TextBlock.Text.
            var instances = new List<ComboBoxItem>();
            foreach (var sqlInstance in sqlInstances)
            {
                var item = new ComboBoxItem();
                var txt = new TextBlock { Text = sqlInstance.InstanceName };
             
                if (!supportedSql.IsVersionSupported(sqlInstance).Value)
                { 
                    txt.Foreground = new SolidColorBrush(Colors.Gray);
                }

                item.Content = txt;

                instances.Add(item);
            }
          
            if (canInstallRemoteOrSqlExpress)
            {
                this.chkEnableSplitInstall.Checked += this.EnableSplitInstallCheckboxValueChanged;
                this.chkEnableSplitInstall.Unchecked += this.EnableSplitInstallCheckboxValueChanged;
            }
            else
            {
                this.pnlEnableSplitInstall.Visibility = Visibility.Collapsed;
            }

            this.cmbServerName.SetBinding(ItemsControl.ItemsSourceProperty, new Binding { Source = instances });
            // The handler is attached before any SelectedIndex is set below, so a preselected
            // unsupported instance shows its version message right away.
            this.cmbServerName.SelectionChanged += this.CmbServerName_SelectionChanged;

            // Preselection order: a lone instance is chosen even if unsupported, then a supported
            // "localhost", then the only supported instance; e.g. [A unsupported, B supported, C
            // unsupported] selects B, and two supported non-localhost instances select nothing.
            if (sqlInstances.Count == 1)
            {
                this.cmbServerName.SelectedIndex = 0;
            }
            else if (sqlInstances.Any(x => x.InstanceName == "localhost" && supportedSql.IsVersionSupported(x).Value))
            {
                foreach (ComboBoxItem instance in instances)
                {
                    if (((TextBlock)instance.Content).Text == "localhost")
                    {
                        this.cmbServerName.SelectedIndex = this.cmbServerName.Items.IndexOf(instance);
                    }
                }
            }
            else if (sqlInstances.Count(x => supportedSql.IsVersionSupported(x).Value) == 1)
            {
                string firstInstance = sqlInstances.First(x=> supportedSql.IsVersionSupported(x).Value).InstanceName;
                foreach (ComboBoxItem instance in instances)
                {
                    if (((TextBlock)instance.Content).Text == firstInstance)
                    {
                        this.cmbServerName.SelectedIndex = this.cmbServerName.Items.IndexOf(instance);
                    }
                }
            }

            // Three layouts: no instances with split install unchecked shows only the Express
            // panel; no instances with it checked hides the Express panel; detected instances show
            // only the connection grid.
            if (this.ShouldInstallSQLExpress())
            {
                this.grdSqlConnection.Visibility = Visibility.Collapsed;
            }
            else if(this.NoSqlInstances)
            {
                if (this.chkEnableSplitInstall.IsChecked.Value)
                {
                    this.pnlSqlExpress.Visibility = Visibility.Collapsed;
                }
            }
            else
            {
                this.pnlEnableSplitInstall.Visibility = Visibility.Collapsed;
                this.pnlSqlExpress.Visibility = Visibility.Collapsed;
            }
        }

        // property for view model
        public SqlCredential Model { get; private set; }
        public bool NoSqlInstances => !this.sqlInstances.Any();
        public bool IsSplitInstall => this.chkEnableSplitInstall.IsChecked.Value;

        /// <summary>
        /// Backed directly by the combo box's IsEditable; when editable, a typed server name not in
        /// the list ends up in cmbServerName.Text and is what IsValid connects to.
        /// </summary>
        public bool CanEditServerName
        {
            get
            {
                return this.cmbServerName.IsEditable;
            }

            // for custom dev to be able to enter a remote db
            set
            {
                this.cmbServerName.IsEditable = value;

            }
        }

        /// <summary>
        /// Clears any old message, then shows the version message when the chosen detected instance
        /// is unsupported; names not found in sqlInstances produce no message.
        /// </summary>
        private void CmbServerName_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            this.SetValidationMessage(string.Empty);

            // The type check guards the casts below, since only the ComboBoxItems built in the
            // constructor are expected here.
            if (this.cmbServerName.SelectedItem != null && this.cmbServerName.SelectedItem.GetType() == typeof(ComboBoxItem))
            {
                try
                {
                    var item = (ComboBoxItem)this.cmbServerName.SelectedItem;
                    var text = (TextBlock) item.Content;

                    if (this.sqlInstances.Any(x => x.InstanceName == text.Text))
                    {
                        var instance = this.sqlInstances.First(x => x.InstanceName == text.Text);
                        var versionTupple = this.supportedSql.IsVersionSupported(instance);

                        if (!versionTupple.Value)
                        {
                            
                            this.SetValidationMessage(versionTupple.Key);
                        }
                    }
                }
                catch
                {
                    // Do not fail here with invalid conversions. Currently not known
                    // after updating to .NET 4 what can be in the selected item.
                }
            }
        }

        /// <summary>
        /// Switches between the Express panel and the connection grid so only one is shown, and
        /// clears any message left from the other mode.
        /// </summary>
        private void EnableSplitInstallCheckboxValueChanged(object sender, RoutedEventArgs e)
        {
            this.SetValidationMessage(string.Empty);
            if (this.chkEnableSplitInstall.IsChecked.Value)
            {
                this.pnlSqlExpress.Visibility = Visibility.Collapsed;
                this.grdSqlConnection.Visibility = Visibility.Visible;
            }
            else
            {
                this.pnlSqlExpress.Visibility = Visibility.Visible;
                this.grdSqlConnection.Visibility = Visibility.Collapsed;
            }
        }

        /// <summary>
        /// Order matters: credentials must be present before the Model is built, the Model must
        /// validate before any connection is tried, and the local-default flag is set last on the
        /// Model that passed every check.
        /// </summary>
        public bool IsValid()
        {
            this.SetValidationMessage(string.Empty);

            if (this.ShouldInstallSQLExpress())
            {
                if (!this.HasEnoughDefaultDriveSpace())
                {
                    // The message appends a single drive letter, the first character of the common
                    // application data path.
                    this.SetValidationMessage($"{Properties.Resources.Require8GBOnDrive} {Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)[0].ToString()}");
                    return false;
                }
            }
            else
            {
                if (!this.chkWindows.IsChecked.Value)
                {
                    if (string.IsNullOrWhiteSpace(this.txtUsername.Text) || string.IsNullOrWhiteSpace(this.txtPassword.Password))
                    {
                        this.SetValidationMessage(Properties.Resources.EnterSqlCredentials);
                        return false;
                    }
                }

                // Windows authentication uses the server-only constructor, so username and
                // password are ignored when that box is checked.
                this.Model = this.chkWindows.IsChecked.Value ? new SqlCredential(this.cmbServerName.Text) : new SqlCredential(this.cmbServerName.Text, this.txtUsername.Text, this.txtPassword.Password);
            
                var response = this.Model.TryValidate();
                if (!response.IsSuccess)
                {
                    // Only the first failed result is shown, even if the Model reports several.
                    this.SetValidationMessage(response.Results.OfType<FailedResult>().First().Message);
                    return false;
                }

                if (!this.CanConnectDatabase())
                {
                    return false;
                }
            }

            // Also runs on the SQL Express path, where it returns at once without touching Model.
            this.SetModelVariableSqlLocalDefault();

            return true;
        }

        private bool HasEnoughDefaultDriveSpace()
        {
            // The drive is matched by the first character of the system folder's root, e.g. "C:\"
            // gives 'C'; the limit is 1024^3 * 8 = 8,589,934,592 bytes, and IsReady is tested
            // first because free space cannot be read from a drive that is not ready.
            return DriveInfo.GetDrives().Any(x => x.Name[0] == Path.GetPathRoot(Environment.GetFolderPath(Environment.SpecialFolder.System))[0] && x.IsReady && x.AvailableFreeSpace >= (long)Math.Pow(1024, 3) * 8);
        }

        /// <summary>
        /// Checks run in a fixed order and stop at the first failure, each setting its own message:
        /// connection, sysadmin membership, mixed mode, instance info, version, then the optional
        /// SQL Browser and TCP/IP checks.
        /// </summary>
        private bool CanConnectDatabase()
        {
            if (this.ShouldInstallSQLExpress())
            {
                return true;
            }

            this.log.LogMessage($"SQL Instance: {this.cmbServerName.Text} Uses Windows authentication: {this.chkWindows.IsChecked.Value}");

            var connSuccess = conn.TestConnection(this.Model);
            this.log.LogMessage("Testing database connection. Result: " + connSuccess);
            if (!connSuccess)
            {
                this.SetValidationMessage(Properties.Resources.SqlConnectionError);
                return false;
            }

            var isAdmin = conn.IsUserAdmin(this.Model);
            this.log.LogMessage("Checking if user is a member of the sysadmin role. Result: " + isAdmin);
            if (!isAdmin)
            {
                this.SetValidationMessage(Properties.Resources.SqlUserMustBeSysadmin);
                return false;
            }

            var isMixedMode = conn.IsMixedMode(this.Model);
            this.log.LogMessage("Checking if the SQL instance has mixed mode enabled Result: " + isMixedMode);
            // Mixed mode is required even when the user connects with Windows authentication.
            if (!isMixedMode)
            {
                this.SetValidationMessage(Properties.Resources.SqlAuthDisabled);
                return false;
            }

            // The version and local/named checks below use the instance details returned by the
            // server, not the entry picked in the combo box.
            var instance = conn.GetInstanceInfo(this.Model);
            if (instance == null)
            {
                this.SetValidationMessage(Properties.Resources.SqlInstanceNull);
                return false;
            }

            var versionTupple = this.supportedSql.IsVersionSupported(instance);

            if (!versionTupple.Value)
            {
                this.SetValidationMessage(versionTupple.Key);
                return false; 
            }

            // No message is set here because SqlBrowserServiceInAcceptableState sets its own.
            if (this.sqlBrowserServiceRequired && !this.SqlBrowserServiceInAcceptableState(instance))
            {
                return false;
            }

            if (this.tcpIpProtocolRequired && !this.IsTcpEnabled(instance))
            {
                this.SetValidationMessage(Properties.Resources.SqlTcpIpDisabled);
                return false;
            }

            return true;
        }

        /// <summary>
        /// True only when no instance was detected and split install is unchecked, i.e. SQL Express
        /// is to be installed.
        /// </summary>
        private bool ShouldInstallSQLExpress() => this.NoSqlInstances ? !this.chkEnableSplitInstall.IsChecked.Value : false;

        public void SetValidationMessage(string message)
        {
            // Queued on the UI thread so it can be called from any thread; updates apply later but
            // in call order, so a clear followed by a set ends with the set message.
            Dispatcher.BeginInvoke(new Action(() =>
            {
                this.tbkValidationMessage.Text = message;
            }));
        }

        /// <summary>
        /// Remote instances always pass. Local ones are read from the 64-bit registry view, so a
        /// 32-bit process still sees the SQL Server keys, and else from the 32-bit view.
        /// </summary>
        private bool IsTcpEnabled(SqlServerInstance instance)
        {
            if (instance.IsLocalInstance)
            {
                // The default instance's registry name; a named instance such as "HOST\SQLEXPRESS"
                // uses the part after the backslash, "SQLEXPRESS".
                string instanceName = "MSSQLSERVER";

                if (instance.IsNamedInstance)
                {
                    instanceName = instance.InstanceName.Split('\\')[1]; // Get name after '\'
                }

                RegistryKey key = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64);
                // Maps the instance name to the instance id that names its configuration key.
                string instanceId = (string)key.OpenSubKey(@"SOFTWARE\Microsoft\Microsoft SQL Server\Instance Names\SQL")?.GetValue(instanceName);
                if (instanceId == null)
                {
                    // 32-bit instances keep their keys in the 32-bit view.
                    key = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32);
                    instanceId = (string)key.OpenSubKey(@"SOFTWARE\Microsoft\Microsoft SQL Server\Instance Names\SQL")?.GetValue(instanceName);
                }
                if (instanceId == null)
                {
                    return false;
                }
                // Read from whichever registry view yielded the instance id; a missing key or
                // value counts as 0.
                int tcpEnabled = (int?)key.OpenSubKey(@"SOFTWARE\Microsoft\Microsoft SQL Server\" + instanceId + @"\MSSQLServer\SuperSocketNetLib\Tcp")?.GetValue("Enabled") ?? 0;

                // Only the value 1 counts as enabled.
                if (tcpEnabled != 1)
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Reads the service's Start value from its registry key; only ServiceStartMode.Disabled
        /// fails, so manual and automatic services pass and may be started by the caller.
        /// </summary>
        private bool IsServiceEnabled(string serviceName)
        {
            var value = (int)Registry.LocalMachine.OpenSubKey($@"SYSTEM\CurrentControlSet\Services\{serviceName}").GetValue("Start");

            if (value == (int)ServiceStartMode.Disabled)
            {
               return false;
            }

            return true;
        }

        /// <summary>
        /// Sets Model.InstanceIsLocalAndDefaultOrNoSQLInstalled to 1 for a local, unnamed instance
        /// reached with Windows authentication, or when no connection or instance info is
        /// available, and to 0 otherwise; it tests the connection again rather than reusing
        /// CanConnectDatabase's result.
        /// </summary>
        private void SetModelVariableSqlLocalDefault()
        {
            try
            {
                bool instanceIsLocalAndDefault = false;

                if (this.ShouldInstallSQLExpress())
                {
                    return;
                }
                else if (this.conn.TestConnection(this.Model))
                {
                    var instance = this.conn.GetInstanceInfo(this.Model);

                    
                    if(instance != null)
                    {
                        if (instance.IsLocalInstance && !instance.IsNamedInstance && this.chkWindows.IsChecked.Value)
                        {
                            this.log.LogMessage($"SQL instance '{instance.InstanceName}' is local and default and Windows Authentication.");
                            instanceIsLocalAndDefault = true;
                        }
                        else
                        {
                            this.log.LogMessage($"SQL instance '{instance.InstanceName}' is NOT local and default and Windows Authentication.");
                        }
                    }
                    else
                    {
                        this.log.LogMessage("SQL instance is invalid.");
                        instanceIsLocalAndDefault = true; // if it is invalid then it must be a installation where there is no sql server instances installed.
                    }

                  
                }
                else
                {
                    instanceIsLocalAndDefault = true; // if connection can not be established then sql install is needed
                }

                // Convert.ToInt32 maps true to 1 and false to 0.
                Model.InstanceIsLocalAndDefaultOrNoSQLInstalled = Convert.ToInt32(instanceIsLocalAndDefault);
            }
            catch (Exception exception)
            {
                this.log.LogException(exception);
                // The exception is logged and rethrown, so it reaches the caller of IsValid.
                throw;
            }
        }
        
        /// <summary>
        /// Only local named instances depend on the SQL Browser service here; every other instance
        /// passes.
        /// </summary>
        private bool SqlBrowserServiceInAcceptableState(SqlServerInstance instance)
        {
            if (instance.IsLocalInstance && instance.IsNamedInstance)
            {
                this.log.LogMessage($"SQL instance '{instance.InstanceName}' is a named instance");

                try
                {                   
                    if (this.IsServiceEnabled("SQLBrowser"))
                    {
                        this.log.LogMessage("SQLBrowser service is enabled");
                        // Looked up by service name among all installed services.
                        ServiceController sqlBrowserService = ServiceController.GetServices().FirstOrDefault(x => x.ServiceName == "SQLBrowser");
                        
                        if (sqlBrowserService.Status != ServiceControllerStatus.Running)
                        {
                            this.log.LogMessage("starting service SQLBrowser");
                            sqlBrowserService.Start();
                            try
                            {
                                // Waits at most 15 seconds for the service to report Running
                                // before showing the start-manually message.
                                sqlBrowserService.WaitForStatus(ServiceControllerStatus.Running, new TimeSpan(0, 0, 15));
                            }
                            catch(System.ServiceProcess.TimeoutException tEx)
                            {
                                this.log.LogException(tEx);
                                this.log.LogMessage($"{sqlBrowserService.DisplayName} service was unable to start. Please start the {sqlBrowserService.DisplayName} service manually.");
                                this.SetValidationMessage(string.Format(Properties.Resources.StartServiceManually, sqlBrowserService.DisplayName));
                                return false;
                            }
                            this.log.LogMessage($"service status: {sqlBrowserService.Status}");
                        }
                        else
                        {
                            this.log.LogMessage("SQLBrowser service already running");
                        }        
                    }
                    else
                    {
                        this.log.LogMessage(new[] { "SQLBrowser service is disabled. SQLBrowser service is required.", "Verify SQL Server Browser service start mode is set to 'Automatic' and the status is 'Running'." });
                        this.SetValidationMessage(Properties.Resources.EnableSqlBrowser);
                        return false;
                    }                    
                }
                catch(Exception ex)
                {
                    this.log.LogException(ex);
                    this.log.LogMessage("Unable to determine the status of the SQL Server Browser service");
                    this.SetValidationMessage(Properties.Resources.UnknownSqlBrowserStatus);
                    return false;
                }            
            }

            return true;
        }
    }
}
