/*
 * WPF view that collects a SQL Server credential for an upgrade and accepts it only after a chain
 * of checks. IsValid builds a SqlCredential for the fixed server name, using either Windows
 * authentication or the typed user name and password, and validates it. It then calls
 * CanConnectDatabase, which stops at the first failing server check and shows the reason. On
 * success, IsValid records in the model whether the instance is local, default and reached with
 * Windows authentication. Every message goes through SetValidationMessage, which posts the change
 * to the dispatcher. The local TCP/IP and SQL Browser checks read the registry and service
 * controller, and run only when the constructor flags ask for them.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using JALBERIO.Setup.Stick.Validation;
using JALBERIO.Setup.Stick.SQL;
using System.ServiceProcess;
using Microsoft.Win32;

namespace JALBERIO.Setup.Stick.UI.Views
{
    /// <summary>
    /// Interaction logic for UpgradeDatabaseConnectionView.xaml
    /// </summary>
    public partial class UpgradeDatabaseConnectionView : UserControl, IViewWithModel<SqlCredential>
    {
        private ILog log;
        private ISqlServerConnector conn;
        public SqlCredential Model { get; private set; }
        public string[] DatabaseVariables { get; private set; }
        public string[] UsernameVariables { get; private set; }
        public string[] PasswordVariables { get; private set; }
        /// <summary>
        /// Decides whether the reported instance version is accepted. Its result is a pair whose
        /// Value is the verdict and whose Key is the message to show.
        /// </summary>
        private SqlVersionCompare supportedSql;
        private bool tcpIpProtocolRequired = false;
        private bool sqlBrowserServiceRequired  = false;

        public UpgradeDatabaseConnectionView(ILog log, String serverName, ISqlServerConnector conn, string[] DatabaseVariables, string[] UsernameVariables, string[] PasswordVariables, SqlVersionCompare supportedSql, bool tcpIpProtocolRequired, bool sqlBrowserServiceRequired)
        {
            InitializeComponent();
            this.log = log;
            this.conn = conn;
            this.DatabaseVariables = DatabaseVariables;
            this.UsernameVariables = UsernameVariables;
            this.PasswordVariables = PasswordVariables;
            this.supportedSql = supportedSql;
            this.tcpIpProtocolRequired = tcpIpProtocolRequired;
            this.sqlBrowserServiceRequired = sqlBrowserServiceRequired;

            // The server name is fixed at construction and only displayed. An empty name just
            // shows the not-found message; construction still completes.
            tbkServerName.Text = serverName;

            if (String.IsNullOrEmpty(tbkServerName.Text))
            {
                this.SetValidationMessage(Properties.Resources.SqlInstanceNotFound);
            }
        }

        public bool IsValid()
        {
            // Clears any earlier message first. Both this update and any later failure message are
            // queued through the dispatcher, and they are applied in the order they were posted.
            this.SetValidationMessage(String.Empty);

            // IsChecked is a nullable bool, so .Value assumes the checkbox is either checked or
            // unchecked, not indeterminate. With SQL authentication, both the user name and the
            // password must be non-blank.
            if(!chkWindows.IsChecked.Value)
            { 
                if (String.IsNullOrWhiteSpace(this.txtUsername.Text) || String.IsNullOrWhiteSpace(this.txtPassword.Password))
                {
                    this.SetValidationMessage(Properties.Resources.EnterSqlCredentials);
                    return false;
                }
            }

            // With Windows authentication the server-only constructor is used, and any typed user
            // name and password are ignored.
            this.Model = chkWindows.IsChecked.Value ? new SqlCredential(this.tbkServerName.Text.ToString()) : new SqlCredential(this.tbkServerName.Text.ToString(), this.txtUsername.Text, this.txtPassword.Password);
            
            var validationResponse = this.Model.TryValidate();
            if(!validationResponse.IsSuccess)
            {
                // Only the first FailedResult's message is shown, even when several results
                // failed.
                this.SetValidationMessage(validationResponse.Results.OfType<FailedResult>().First().Message);
                return false;
            }

            if(!this.CanConnectDatabase())
                return false;


            // Runs only after every check has passed, so the flag is set only on a model that
            // passed validation.
            SetModelVariableSqlLocalDefault();
            
            return true;
        }

        /// <summary>
        /// Checks run in a fixed order: connection, sysadmin membership, mixed-mode authentication,
        /// instance info, supported version, SQL Browser service and TCP/IP. The first failure sets
        /// its message and returns false. Each result is logged as it is obtained.
        /// </summary>
        private bool CanConnectDatabase()
        {
            log.LogMessage("SQL Server: " + this.tbkServerName.Text + " Uses Windows authentication: " + this.chkWindows.IsChecked.Value);

            // testing connection
            var testConnection = this.conn.TestConnection(this.Model);
            log.LogMessage("Testing database connection. Result: " + testConnection);
            if (!testConnection)
            {
                this.SetValidationMessage(Properties.Resources.SqlConnectionError);
                return false;
            }


            var isUserAdmin = this.conn.IsUserAdmin(this.Model);
            log.LogMessage("Checking if user is a member of the sysadmin role. Result: " + isUserAdmin);
            if (!isUserAdmin)
            {
                this.SetValidationMessage(Properties.Resources.SqlUserMustBeSysadmin);
                return false;
            }

            // Mixed mode is required even when Windows authentication was chosen.
            var isMixedMode = this.conn.IsMixedMode(this.Model);
            log.LogMessage("Checking if the SQL instance has mixed mode enabled Result: " + isMixedMode);

            //testing authentication
            if (!isMixedMode)
            {
                this.SetValidationMessage(Properties.Resources.SqlAuthDisabled);
                return false;
            }

            var instance = this.conn.GetInstanceInfo(this.Model);
            if (instance == null)
            {
                this.SetValidationMessage(Properties.Resources.SqlInstanceNull);
                return false;
            }

            // Example: if IsVersionSupported returns Value false, its Key text becomes the message
            // shown.
            var supportedResult = this.supportedSql.IsVersionSupported(instance);
            if (!supportedResult.Value)
            {
                this.SetValidationMessage(supportedResult.Key);
                return false;
            }

            // only check for service if target instance is named and local
            if(this.sqlBrowserServiceRequired)
            {
                // SqlBrowserServiceInAcceptableState sets its own message before returning false,
                // so no message is set here.
                if(!SqlBrowserServiceInAcceptableState(instance))
                {
                    return false; 
                }
            }

            if(this.tcpIpProtocolRequired)
            {
                if(!IsTcpEnabled(instance))
                {
                    this.SetValidationMessage(Properties.Resources.SqlTcpIpDisabled);
                    return false; 
                }
            }

            return true;
        }

        public void SetValidationMessage(String message)
        {
            // BeginInvoke queues the update on the UI thread and returns at once. The method can
            // therefore be called from any thread, but the text changes only when the dispatcher
            // processes the queued update.
            this.Dispatcher.BeginInvoke(new Action(() => this.tbkValidationMessage.Text = message));
        }

        /// <summary>
        /// Connects again to fetch the instance info, then stores 1 or 0 in
        /// InstanceIsLocalAndDefaultOrNoSQLInstalled via Convert.ToInt32. Example: a local default
        /// instance with Windows authentication gives 1, while the same instance with SQL
        /// authentication, or any named or remote instance, gives 0. A failed connection or missing
        /// instance info also gives 1. Any exception is logged and then rethrown to the caller of
        /// IsValid.
        /// </summary>
        private void SetModelVariableSqlLocalDefault()
        {
           try
            {
                bool instanceIsLocalAndDefault;
                if (this.conn.TestConnection(Model))
                {
                    var instance = this.conn.GetInstanceInfo(this.Model);
                    if (instance != null)
                    {
                        if(instance.IsLocalInstance && !instance.IsNamedInstance && chkWindows.IsChecked.Value)
                        {
                            log.LogMessage("SQL instance '" + instance.InstanceName + "' is local and default and Windows Authentication.");
                            instanceIsLocalAndDefault = true;
                        }
                        else
                        {
                            log.LogMessage("SQL instance '" + instance.InstanceName + "' is NOT local and default and Windows Authentication..");
                            instanceIsLocalAndDefault = false;
                        }
                    }
                    else
                    {
                        log.LogMessage("SQL instance is invalid.");
                        instanceIsLocalAndDefault = true;
                    }
                }
                else
                {
                    instanceIsLocalAndDefault = true;
                }
                Model.InstanceIsLocalAndDefaultOrNoSQLInstalled = Convert.ToInt32(instanceIsLocalAndDefault);
            }
           catch(Exception e)
           {
                log.LogException(e); 
                throw; 
           }
        }

        private bool IsTcpEnabled(SqlServerInstance instance)
        {
            // Remote instances are not checked and count as TCP-enabled.
            if(instance.IsLocalInstance)
            {   
                string instanceName = "MSSQLSERVER";
                
                if(instance.IsNamedInstance)
                {
                    // Example: "HOST\SALES" yields "SALES". A default instance keeps MSSQLSERVER
                    // as the name to look up.
                    instanceName = instance.InstanceName.Split('\\')[1]; // this returns SERVER\\INSTANCENAME format, so split this to get the name only instance name

                }
               
                // The 64-bit registry view is opened explicitly, so a 32-bit process still reads
                // SQL Server's 64-bit keys.
                var reg = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64);
                // Instance Names\SQL maps the instance name to the key name that holds its network
                // settings. An Enabled value of 1 under Tcp means TCP/IP is on.
                string instanceRegistryKeyName = (string) reg.OpenSubKey(@"SOFTWARE\Microsoft\Microsoft SQL Server\Instance Names\SQL", false).GetValue(instanceName);

                int tcpEnabled = (int)reg.OpenSubKey(@"SOFTWARE\Microsoft\Microsoft SQL Server\" + instanceRegistryKeyName + @"\MSSQLServer\SuperSocketNetLib\Tcp", false).GetValue("Enabled");
                
                return (tcpEnabled == 1);
            }
            
            return true;
        }

        private bool IsServiceEnabled(string serviceName)
        {
            var reg = Registry.LocalMachine;
            // Start holds the service start mode. Only Disabled (4) counts as off, so Manual (3)
            // and Automatic (2) both pass.
            int startValue = (int)reg.OpenSubKey(@"SYSTEM\CurrentControlSet\Services\" + serviceName, false).GetValue("Start");

            if (startValue == (int)ServiceStartMode.Disabled)
            {
                return false;
            }
            else
            {
                return true;
            }
        }

        private bool SqlBrowserServiceInAcceptableState(SqlServerInstance instance)
        {

            // Only local named instances are checked; remote or default instances pass
            // immediately.
            if(instance.IsLocalInstance && instance.IsNamedInstance)
            {
                log.LogMessage("SQL instance '" + instance.InstanceName + "' is a named instance");
                try
                {
                    if(IsServiceEnabled("SQLBrowser"))
                    {
                        log.LogMessage("SQLBrowser service is enabled");

                        // Check if SQLBrowser is running..if not then start it
                        var browserService = ServiceController.GetServices().FirstOrDefault(x => x.ServiceName == "SQLBrowser");

                        // A stopped service is started and given 15 seconds to reach Running. If
                        // WaitForStatus times out, the user is told to start the service manually.
                        if (browserService.Status != ServiceControllerStatus.Running)
                        {
                            log.LogMessage("starting service SQLBrowser");
                        
                            browserService.Start();
                            try
                            {
                                browserService.WaitForStatus(ServiceControllerStatus.Running, new TimeSpan(0,0,15));
                            }
                            catch(System.ServiceProcess.TimeoutException e)
                            {
                                log.LogException(e);
                                log.LogMessage(browserService.DisplayName + " service was unable to start. Please start the " + browserService.DisplayName + " service manually.");
                                SetValidationMessage(String.Format(Properties.Resources.StartServiceManually, browserService.DisplayName));
                                return false;
                            }
                            log.LogMessage(String.Format("service status: {0}",browserService.Status));
                        }
                        else
                        {
                            log.LogMessage("SQLBrowser service already running");
                        }
                    }
                    else 
                    {
                        // A disabled service is not started here, because its start mode has to be
                        // changed by the user.
                        log.LogMessage(new String[] { "SQLBrowser service is disabled. SQLBrowser service is required.", "Verify SQL Server Browser service start mode is set to 'Automatic' and the status is 'Running'." });
                        SetValidationMessage(Properties.Resources.EnableSqlBrowser);
                        return false; // since the browser service no. is required and needs to be checked manually, we are not able start it via code, so return false instead                        
                    }

                }
                catch(Exception e)
                {
                    // Any other failure, such as a missing registry key or a Start call that
                    // throws, ends here with the unknown-status message.
                    log.LogException(e); 
                    log.LogMessage("Unable to determine the status of the SQL Server Browser service");
                    SetValidationMessage(Properties.Resources.UnknownSqlBrowserStatus);
                    return false; // can't determine if browser service is running, return false
                }
            }

            return true; // its SqlInstance is not named and local. so we dont check browser service on it
        }
    }
}
