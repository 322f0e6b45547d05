/*
 * Lets the user pick a SQL Server instance and credentials, or, when no instance is listed on a
 * non-server OS, switches to a SQL Express path where only disk space is checked. The constructor
 * fills the combo box from the instance list, greys unsupported versions and preselects a default,
 * and selection changes show version warnings. IsValid builds the SqlCredential Model, validates
 * it, then CanConnectDatabase runs ordered checks through the connector and stops at the first
 * failure, leaving its message. Messages are queued on the Dispatcher rather than set directly.
 */
using JALBERIO.Setup.Stick.SQL;
using JALBERIO.Setup.Stick.Validation;
using Microsoft.Win32;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.ServiceProcess;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace JALBERIO.Setup.Stick.UI.Views
{
	public partial class DatabaseConnectionView : UserControl, IViewWithModel<SqlCredential>
	{
		private ILog log;
		private ISqlServerConnector conn;
		private List<SqlServerInstance> sqlInstances;
		/// <summary>
		/// These two flags switch on the optional browser-service and TCP checks at the end of
		/// CanConnectDatabase.
		/// </summary>
		private bool tcpIpProtocolRequired;
		private bool sqlBrowserServiceRequired;
		private IEnvironment environment;
		/// <summary>
		/// IsVersionSupported returns a pair whose Value is the verdict and whose Key is the
		/// message shown when that verdict is false.
		/// </summary>
		private SqlVersionCompare supportedSql;

		public SqlCredential Model { get; private set; }

		public bool InstallSqlExpress
		{
			get
			{
				// Decides which of the two panels the constructor leaves visible, and IsValid and
				// CanConnectDatabase both branch on it.
				return !sqlInstances.Any() && !environment.IsServerOs;
			}
		}

		public bool CanEditServerName
		{
			get
			{
				return cmbServerName.IsEditable;
			}
			set
			{
				// Forwards to the combo box, so it only works after InitializeComponent has
				// created it.
				cmbServerName.IsEditable = value;
			}
		}

		public DatabaseConnectionView(ILog log,
			List<SqlServerInstance> sqlInstances,
			ISqlServerConnector conn,
			bool CanEditServerName,
			bool tcpIpProtocolRequired,
			bool sqlBrowserServiceRequired,
			IEnvironment environment,
			SqlVersionCompare supportedSql)
		{
			InitializeComponent();
			this.log = log;
			this.conn = conn;
			this.sqlInstances = sqlInstances;
			this.CanEditServerName = CanEditServerName;
			this.tcpIpProtocolRequired = tcpIpProtocolRequired;
			this.sqlBrowserServiceRequired = sqlBrowserServiceRequired;
			this.environment = environment;
			this.supportedSql = supportedSql;

			// Each item wraps a TextBlock holding the instance name, and later code matches items
			// back to sqlInstances by that text.
			var comboBoxItems = new List<ComboBoxItem>();
			foreach (var instance in sqlInstances)
			{
				var item = new ComboBoxItem();
				var text = new TextBlock { Text = instance.InstanceName };
				// Unsupported instances stay selectable; only their text is greyed.
				if (!supportedSql.IsVersionSupported(instance).Value)
				{
					text.Foreground = new SolidColorBrush(Colors.Gray);
				}
				item.Content = text;
				comboBoxItems.Add(item);
			}
			cmbServerName.SetBinding(ComboBox.ItemsSourceProperty, new System.Windows.Data.Binding() { Source = comboBoxItems });
			// Hooked before the default is chosen, so setting SelectedIndex below already runs the
			// handler. Defaults are tried in order: a lone instance even if unsupported, else a
			// supported "localhost", else the only supported instance; otherwise nothing is
			// selected.
			cmbServerName.SelectionChanged += CmbServerName_SelectionChanged;

			// set default server instance
			if (sqlInstances.Count == 1)
			{
				// only one
				cmbServerName.SelectedIndex = 0;
			}
			else if (sqlInstances.Where(x => x.InstanceName == "localhost" && supportedSql.IsVersionSupported(x).Value).Any())
			{
				// localhost
				foreach (var item in comboBoxItems)
				{
					if (((TextBlock)item.Content).Text == "localhost")
					{
						// IndexOf finds the item because ItemsSource is bound to this same list of
						// ComboBoxItem objects.
						cmbServerName.SelectedIndex = cmbServerName.Items.IndexOf(item);
					}
				}
			}
			else if (sqlInstances.Where(x => supportedSql.IsVersionSupported(x).Value).Count() == 1)
			{
				// only one instance with supported version
				var instanceName = sqlInstances.Where(x => supportedSql.IsVersionSupported(x).Value).First().InstanceName;
				foreach (var item in comboBoxItems)
				{
					if (((TextBlock)item.Content).Text == instanceName)
					{
						cmbServerName.SelectedIndex = cmbServerName.Items.IndexOf(item);
					}
				}
			}

			if (InstallSqlExpress)
			{
				grdSqlConnection.Visibility = Visibility.Collapsed;
			}
			else
			{
				pnlSqlExpress.Visibility = Visibility.Collapsed;
			}
		}

		private void CmbServerName_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			SetValidationMessage(String.Empty);

			// Guards the casts below; with no selection no message is shown.
			if (cmbServerName.SelectedItem != null &&
				cmbServerName.SelectedItem.GetType().Equals(typeof(ComboBoxItem)))
			{
				try
				{
					var selectedItem = (ComboBoxItem)cmbServerName.SelectedItem;
					var text = (TextBlock)selectedItem.Content;

					// Names not found in sqlInstances leave the message empty.
					if (sqlInstances.Where(x => x.InstanceName == text.Text).Any())
					{
						var instance = sqlInstances.Where(x => x.InstanceName == text.Text).First();
						var versionCheck = supportedSql.IsVersionSupported(instance);
						if (!versionCheck.Value)
						{
							SetValidationMessage(versionCheck.Key);
						}
					}
				}
				catch
				{
					// there might not be items in the combobox
				}
			}
		}

		public bool IsValid()
		{
			SetValidationMessage(String.Empty);

			if (InstallSqlExpress)
			{
				// On the Express path the Model is left as it is and no connection is tried.
				if (!HasEnoughDefaultDriveSpace())
				{
					// Appends the first character of the common application data path, for example
					// 'C' from "C:\ProgramData".
					SetValidationMessage($"{Properties.Resources.Require8GBOnDrive} {Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)[0].ToString()}");
					return false;
				}
				return true;
			}

			// A checked box means Windows authentication, so username and password are only
			// required otherwise.
			if (!chkWindows.IsChecked.Value)
			{
				if (String.IsNullOrWhiteSpace(txtUsername.Text) || String.IsNullOrWhiteSpace(txtPassword.Password))
				{
					SetValidationMessage(Properties.Resources.EnterSqlCredentials);
					return false;
				}
			}

			// Uses the combo text, so a typed name counts when editing is allowed; the Model is
			// replaced on each call even if later checks fail.
			Model = chkWindows.IsChecked.Value ? new SqlCredential(cmbServerName.Text) : new SqlCredential(cmbServerName.Text, txtUsername.Text, txtPassword.Password);

			var validateModel = Model.TryValidate();
			if (!validateModel.IsSuccess)
			{
				// Only the first failed result is shown.
				SetValidationMessage(validateModel.Results.OfType<FailedResult>().First().Message);
				return false;
			}

			if (!CanConnectDatabase())
			{
				return false;
			}

			return true;
		}

		private bool HasEnoughDefaultDriveSpace()
		{
			// 8589934592 is 8 × 1024³ bytes. The drive is matched by first character, for example
			// 'C' from the system folder root "C:\" against drive name "C:\", and must be ready.
			return DriveInfo.GetDrives().Any(x => x.Name[0] == Path.GetPathRoot(Environment.GetFolderPath(Environment.SpecialFolder.System))[0] && x.IsReady && x.AvailableFreeSpace >= 8589934592L);
		}

		/// <summary>
		/// Returns true if the database can be connected
		/// </summary>
		private bool CanConnectDatabase()
		{
			// if user is allowing the installer to install SQL Express... they changed their mind
			// and pressed the back button... bail now
			if (InstallSqlExpress)
			{
				return true;
			}

			log.LogMessage(String.Format("SQL Instance: {0} Uses Windows authentication: {1}", cmbServerName.Text, chkWindows.IsChecked.Value.ToString()));

			// The checks run in this order: connect, sysadmin, mixed mode, instance info, version,
			// browser service, TCP; each assumes the earlier ones passed.
			bool canConnect = conn.TestConnection(Model);
			log.LogMessage($"Testing database connection. Result: {canConnect.ToString()}");
			if (!canConnect)
			{
				SetValidationMessage(Properties.Resources.SqlConnectionError);
				return false;
			}

			bool isSysAdmin = conn.IsUserAdmin(Model);
			log.LogMessage($"Checking if user is a member of the sysadmin role. Result: {isSysAdmin.ToString()}");
			if (!isSysAdmin)
			{
				SetValidationMessage(Properties.Resources.SqlUserMustBeSysadmin);
				return false;
			}

			bool isMixedMode = conn.IsMixedMode(Model);
			log.LogMessage($"Checking if the SQL instance has mixed mode enabled Result: {isMixedMode.ToString()}");
			if (!isMixedMode)
			{
				SetValidationMessage(Properties.Resources.SqlAuthDisabled);
				return false;
			}

			// The version is checked again on data read from the server, since a typed name need
			// not match a listed instance.
			SqlServerInstance instanceInfo = conn.GetInstanceInfo(Model);
			if (instanceInfo == null)
			{
				SetValidationMessage(Properties.Resources.SqlInstanceNull);
				return false;
			}

			KeyValuePair<string, bool> versionCheck = supportedSql.IsVersionSupported(instanceInfo);
			if (!versionCheck.Value)
			{
				SetValidationMessage(versionCheck.Key);
				return false;
			}

			// check if the SQL Browser service needs to be started
			if (sqlBrowserServiceRequired)
			{
				if (!SqlBrowserServiceInAcceptableState(instanceInfo))
				{
					// The browser check sets its own message, so none is set here.
					return false;
				}
			}

			if (tcpIpProtocolRequired)
			{
				if (!IsTcpEnabled(instanceInfo))
				{
					SetValidationMessage(Properties.Resources.SqlTcpIpDisabled);
					return false;
				}
			}

			return true;
		}

		public void SetValidationMessage(string message)
		{
			// BeginInvoke only queues the update, so the text changes later, after the caller
			// returns when called on the UI thread.
			Dispatcher.BeginInvoke((Action)(() => tbkValidationMessage.Text = message));
		}

		private bool IsTcpEnabled(SqlServerInstance instance)
		{
			// Remote instances are treated as TCP-enabled because only the local registry is read.
			if (instance.IsLocalInstance)
			{
				var instanceName = "MSSQLSERVER";

				if (instance.IsNamedInstance)
				{
					// A named instance such as "HOST\NAME" is looked up by "NAME".
					instanceName = instance.InstanceName.Split('\\')[1];
				}

				var reg = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64);
				var namedRegistryKey = reg.OpenSubKey(@"SOFTWARE\Microsoft\Microsoft SQL Server\Instance Names\SQL", false);
				// The Instance Names value gives the key folder used in the Tcp path below.
				var namedValue = (string)namedRegistryKey?.GetValue(instanceName);
				if (namedValue == null)
				{
					// 32-bit instances keep their keys in the 32-bit view.
					reg = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32);
					namedRegistryKey = reg.OpenSubKey(@"SOFTWARE\Microsoft\Microsoft SQL Server\Instance Names\SQL", false);
					namedValue = (string)namedRegistryKey?.GetValue(instanceName);
				}
				if (namedValue == null)
				{
					return false;
				}

				// reg is whichever view found the name, so the Tcp key is read from that same
				// view; only an Enabled value of 1 counts.
				var registryKey = reg.OpenSubKey($@"SOFTWARE\Microsoft\Microsoft SQL Server\{namedValue}\MSSQLServer\SuperSocketNetLib\Tcp", false);
				return registryKey != null && (int)registryKey.GetValue("Enabled") == 1;
			}
			return true;
		}

		private bool IsServiceEnabled(string serviceName)
		{
			var namedRegistryKey = Registry.LocalMachine.OpenSubKey(@"SYSTEM\CurrentControlSet\Services\" + serviceName, false);
			var start = (int)namedRegistryKey.GetValue("Start");
			// A Start value of 4 is the disabled start type; any other value counts as enabled.
			if (start == 4)
			{
				return false;
			}
			return true;
		}

		private bool SqlBrowserServiceInAcceptableState(SqlServerInstance instance)
		{
			// Only local named instances need the browser here; all others pass.
			if (instance.IsLocalInstance && instance.IsNamedInstance)
			{
				log.LogMessage($"SQL instance '{ instance.InstanceName }' is a named instance");
				try
				{
					if (IsServiceEnabled("SQLBrowser"))
					{
						log.LogMessage("SQLBrowser service is enabled");
						var service = ServiceController.GetServices().FirstOrDefault(x => x.ServiceName == "SQLBrowser");
						if (service.Status != ServiceControllerStatus.Running)
						{
							log.LogMessage($"starting service SQLBrowser");
							service.Start();
							try
							{
								// Waits up to 15 seconds; on timeout the user is asked to start
								// the service by hand.
								service.WaitForStatus(ServiceControllerStatus.Running, new TimeSpan(0, 0, 15));
							}
							catch (System.ServiceProcess.TimeoutException ex)
							{
								log.LogException(ex);
								log.LogMessage($"{service.DisplayName} service was unable to start. Please start the {service.DisplayName} service manually.");
								SetValidationMessage(string.Format(Properties.Resources.StartServiceManually, service.DisplayName));
								return false;
							}

							log.LogMessage($"service status: {service.Status}");
						}
						else
						{
							log.LogMessage($"SQLBrowser service already running");
						}
					}
					else
					{
						log.LogMessage("SQLBrowser service is disabled. SQLBrowser service is required.", "Verify SQL Server Browser service start mode is set to 'Automatic' and the status is 'Running'.");
						SetValidationMessage(Properties.Resources.EnableSqlBrowser);
						return false;
					}
				}
				catch (Exception ex)
				{
					// Any other exception during the checks or the start is reported as an unknown
					// browser status.
					log.LogException(ex);
					log.LogMessage("Unable to determine the status of the SQL Server Browser service");
					SetValidationMessage(Properties.Resources.UnknownSqlBrowserStatus);
					return false;
				}
			}
			return true;
		}
	}
}
