/*
 * Lets the user decide whether databases are removed during uninstall and which SQL credentials to
 * use, and shows which databases go and which stay. The constructor tests a connection with a
 * credential holding only the server name, and that result, kept in sqlConnected, decides whether
 * SetDatabases lists anything. Checkbox changes and TestLogin refresh the lists, and TestLogin and
 * IsValid may update sqlConnected. IsValid rebuilds and validates the credential, and demands a
 * working connection and sysadmin membership only when at least one database would be removed.
 */
using JALBERIO.Setup.Stick.Models;
using JALBERIO.Setup.Stick.SQL;
using JALBERIO.Setup.Stick.Validation;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Media;

namespace JALBERIO.Setup.Stick.UI.Views
{
    public partial class UninstallDatabaseConnectionView : UserControl, IViewWithModel<SqlCredential>, IViewWithValidation
    {
        /// <summary>
        /// Result of the latest connection test; a test that threw also counts as false. While this
        /// is false, SetDatabases shows no databases at all.
        /// </summary>
        private bool sqlConnected;
        private readonly ILog log;
        private readonly ISqlServerConnector conn;
        /// <summary>
        /// Created once and reused: SetDatabaseTooltip loads its text when the connection fails,
        /// and Info_Click shows it.
        /// </summary>
        private readonly DatabaseDialog databaseDialog;
        private readonly List<string> recommended = new List<string>() { "CCT_DB", "FDB_Control" };

        /// <summary> Model containing Username, Password and Server </summary>
        public SqlCredential Model { get; private set; }
        
        /// <summary>SCT Databases to remove</summary>
        public List<DatabaseInfo> DatabaseInfos { get; }

        /// <summary>Remove SQL databases value</summary>
        public bool RemoveDb 
            => chkRemoveDb.IsChecked == null ? false : chkRemoveDb.IsChecked.Value;

        /// <summary>Windows authenticated value</summary>
        public bool WindowsAuth
            => chkWindows.IsChecked == null ? false : chkWindows.IsChecked.Value;

        /// <summary>Controls visibility of try connection button</summary>
        public bool AllowConnectRetry
            => !string.IsNullOrEmpty(tbkServerName.Text);

        /// <summary>
        /// The checkbox handlers are wired before the first SetDatabases call. Any exception from
        /// the initial connection test counts as not connected.
        /// </summary>
        public UninstallDatabaseConnectionView(
            ILog log,
            string serverName,
            ISqlServerConnector conn,
            List<DatabaseInfo> databaseInfos)
        {
            InitializeComponent();
            databaseDialog = new DatabaseDialog();

            this.log = log;
            this.conn = conn;
            this.DatabaseInfos = databaseInfos;
            this.tbkServerName.Text = serverName;

            chkRemoveDb.Checked += CheckboxValueChanged;
            chkRemoveDb.Unchecked += CheckboxValueChanged;
            chkWindows.Checked += CheckboxValueChanged;
            chkWindows.Unchecked += CheckboxValueChanged;

            // This first Model carries only the server name, the same form IsValid builds for
            // Windows authentication.
            Model = new SqlCredential(tbkServerName.Text);

            try { sqlConnected = conn.TestConnection(Model); }
            catch { sqlConnected = false; }
            log.LogMessage($"Database Connection Test Result from database tab init: {sqlConnected.ToString()}");

            SetDatabases();
        }

        /// <summary>
        /// Keeps the controls in line with the two checkboxes. With removal off, the Windows
        /// checkbox and both credential inputs are disabled. With removal on and Windows
        /// authentication, only the Windows checkbox is enabled. With removal on and SQL
        /// authentication, username and password are enabled and the test button is shown. The
        /// lists are then refreshed for the new RemoveDb value.
        /// </summary>
        private void CheckboxValueChanged(object sender, RoutedEventArgs e)
        {   
            // Clearing first removes a stale credentials message when the user switches to a mode
            // that does not need one.
            SetValidationMessage(string.Empty);
            bool allowTestLogin = false;

            if (RemoveDb)
            {
                chkWindows.IsEnabled = true;
                if (WindowsAuth)
                {  
                    txtUsername.IsEnabled = false;
                    txtPassword.IsEnabled = false;
                }
                else
                {                   
                    txtUsername.IsEnabled = true;
                    txtPassword.IsEnabled = true;

                    allowTestLogin = true;

                    // This only warns and blocks nothing; IsValid repeats the check when the user
                    // moves on.
                    if (string.IsNullOrEmpty(txtUsername.Text) ||
                        string.IsNullOrEmpty(txtPassword.Password))
                        SetValidationMessage(Properties.Resources.EnterSqlCredentials);
                }
            }
            else
            {
                chkWindows.IsEnabled = false;
                txtUsername.IsEnabled = false;
                txtPassword.IsEnabled = false;
            }

            ChangeTestLogin(allowTestLogin);
            SetDatabases();
        }

        public void ChangeTestLogin(bool visible)
        {
            // The change is queued on the dispatcher, so the button's visibility updates after the
            // current handler returns.
            this.Dispatcher.BeginInvoke(
                new Action(() => BtnTestLogin.Visibility = visible ? Visibility.Visible : Visibility.Collapsed));
        }

        /// <summary>
        /// Sort Databases into two categories. Databases removed when checked
        /// and databases removed when unchecked. Add each list either to remain
        /// unchanged or to be removed. This is a visual aid for the user.
        /// </summary>
        private void SetDatabases()
        {
            GetDatabaseLists(sqlConnected, RemoveDb, DatabaseInfos, out var removed, out var unchanged);

            SetDatabaseList(removed);
            SetDatabaseTooltip(unchanged);
        }

        /// <summary>
        /// Splits infos by the flag that matches the checkbox: RemovedWhenChecked when removeDb is
        /// true, RemovedWhenUnchecked otherwise. Each entry lands in exactly one list. Example: A
        /// has RemovedWhenChecked true and RemovedWhenUnchecked false, and B the reverse; removeDb
        /// true gives removed [A] and unchanged [B], false gives removed [B] and unchanged [A].
        /// Both lists stay empty when sqlConn is false.
        /// </summary>
        public void GetDatabaseLists(
            bool sqlConn,
            bool removeDb,
            List<DatabaseInfo> infos,
            out List<DatabaseInfo> removed, 
            out List<DatabaseInfo> unchanged)
        {
            removed = new List<DatabaseInfo>();
            unchanged = new List<DatabaseInfo>();

            if (!sqlConn)
                return;

            if (removeDb)
            {
                removed.AddRange(infos.Where(x => x.RemovedWhenChecked));
                unchanged.AddRange(infos.Where(x => !x.RemovedWhenChecked));
            }
            else
            {
                removed.AddRange(infos.Where(x => x.RemovedWhenUnchecked));
                unchanged.AddRange(infos.Where(x => !x.RemovedWhenUnchecked));
            }
        }

        /// <summary>Set list text for view</summary>
        private void SetDatabaseList(IEnumerable<DatabaseInfo> removedInfos)
        {
            // Both outputs are rebuilt on every call. The list view always gets the new rows,
            // which are empty when nothing is removed. TxtDatabaseList is shown only when it holds
            // the "none" text.
            var flowDocument = new FlowDocument();
            var paragraph = new Paragraph();
            var databases = new List<object>();

            if (sqlConnected)
            {
                // Rows are ordered by Sequence, so the display follows that order rather than the
                // order of DatabaseInfos.
                var remove = removedInfos.OrderBy(x => x.Sequence).ToList();

                if (remove.Any())
                {
                    TxtDatabaseList.Visibility = Visibility.Collapsed;
                    // Each row pairs the name with its GetDatabaseDescription text, with every " :
                    // " removed, so " : text" becomes "text". An unknown name gives an empty
                    // description.
                    foreach (var result in remove)
                        databases.Add(new
                        {
                            DatabaseName = result.Name,
                            DatabaseDescription = new StringBuilder()
                                .Append(GetDatabaseDescription(result.Name)
                                .Replace(" : ", ""))
                        });
                }
                else
                {
                    TxtDatabaseList.Visibility = Visibility.Visible;
                    paragraph.Inlines.Add(new Run(Properties.Resources.DatabasesRemovedNone));
                }
            }
            else
            {
                TxtDatabaseList.Visibility = Visibility.Visible;
                paragraph.Inlines.Add(new Run(Properties.Resources.DatabasesRemovedNone));
            }

            databasesToBeRemovedListView.ItemsSource = databases;
            flowDocument.Blocks.Add(paragraph);
            TxtDatabaseList.Document = flowDocument;
        }

        /// <summary>Set tooltip for view</summary>
        private void SetDatabaseTooltip(IEnumerable<DatabaseInfo> unchangedInfos)
        {
            // When connected, builds the header and remaining-databases text that
            // removeDbChkBoxInfo binds through its DataContext. When not connected, turns the
            // server name red, then either loads the connection error into the dialog or, when no
            // server name was given, locks the tab.
            if (sqlConnected)
            {
                tbkServerName.Foreground = Brushes.Black;

                var header = new StringBuilder();
                header.Append(Properties.Resources.DatabaseTooltipHeader);
                header.Append("\n");

                var unchanged = unchangedInfos.OrderBy(x => x.Sequence).ToList();
                var subheader = new StringBuilder();

                if (unchanged.Any())
                {
                    subheader.Append(Properties.Resources.DatabaseTooltipSubHeader);
                    subheader.Append("\n");

                    // Each line reads "• Name: description", because the leading " : " becomes ":
                    // ". An unmapped name leaves just "• Name".
                    foreach (var sql in unchanged.OrderBy(x => x.Sequence))
                        subheader.Append($"• {sql.Name}{GetDatabaseDescription(sql.Name).Replace(" : ", ": ")}\n");
                }
                else
                {
                    subheader.Append(Properties.Resources.DatabaseTooltipNoDatabasesWillRemain);
                }

                this.removeDbChkBoxInfo.DataContext = new
                {
                    TooltipHeader = header.ToString(),
                    TooltipRemainList = subheader.ToString()
                };
            }
            else
            {
                tbkServerName.Foreground = Brushes.Red;

                // A non-empty server name means a retry with credentials is still possible, so the
                // controls are left as they are.
                if (AllowConnectRetry)
                {
                    log.LogMessage($"SQL Instance Name '{tbkServerName.Text}' provided, but connection failed!");
                    databaseDialog.SetDatabases(Properties.Resources.SqlConnectionError);
                }
                else
                {
                    log.LogMessage("No SQL Instance provided! Field is not configurable, disabling the database tab...");

                    // Forcing the removal checkbox off and disabling every input leaves no way to
                    // request database removal without a server.
                    this.chkRemoveDb.IsChecked = false;
                    chkRemoveDb.IsEnabled = false;
                    chkWindows.IsEnabled = false;
                    txtUsername.IsEnabled = false;
                    txtPassword.IsEnabled = false;

                    tbkServerName.Text = Properties.Resources.SqlNotFound;
                    this.databaseDialog.SetDatabases(Properties.Resources.SqlNotFound);
                }
            }
        }

        /// <summary>
        /// Checks in this order and stops at the first failure, leaving its message. Credentials
        /// must be present unless Windows authentication is on, and the credential must pass its
        /// own validation. Only if the current choice removes at least one database must a
        /// connection test and a sysadmin check also pass. Model is replaced before the later
        /// checks, so it holds the last entered credential even when validation fails.
        /// </summary>
        public bool IsValid()
        {
            SetValidationMessage(string.Empty);

            if (!WindowsAuth)
            {
                if (string.IsNullOrWhiteSpace(txtUsername.Text) || string.IsNullOrWhiteSpace(txtPassword.Password))
                {
                    SetValidationMessage(Properties.Resources.EnterSqlCredentials);
                    return false;
                }
            }

            Model = WindowsAuth ?
                new SqlCredential(tbkServerName.Text) :
                new SqlCredential(tbkServerName.Text, txtUsername.Text, txtPassword.Password);

            var result = Model.TryValidate();
            if (!result.IsSuccess)
            {
                // Only the first failed result's message is shown.
                SetValidationMessage(result.Results.OfType<FailedResult>().First().Message);
                return false;
            }

            // Passing true makes the split depend only on the flags and the checkbox, even after
            // an earlier failed connection.
            GetDatabaseLists(true, RemoveDb, DatabaseInfos, out var removed, out var unchanged);
            bool hasDbNodes = removed.Any();

            // If no databases are being removed, this tab should not be required
            if (!hasDbNodes)
                return true;

            log.LogMessage($"SQL Server: {tbkServerName.Text} Uses Windows authentication: {WindowsAuth}");

            try
            {
                // Stored in sqlConnected, so a failure here also empties the lists on the next
                // SetDatabases call.
                sqlConnected = conn.TestConnection(Model);
            }
            catch
            {
                log.LogMessage("Testing database connection threw exception!");
                sqlConnected = false;
            }

            log.LogMessage($"Retesting the sql connection in IsValid. Result: {sqlConnected.ToString()}");

            if (!sqlConnected)
            {
                SetValidationMessage(Properties.Resources.SqlConnectionError);
                return false;
            }

            bool isAdmin;
            try
            {
                // Any exception from the role check counts as not being an administrator.
                isAdmin = conn.IsUserAdmin(Model);
            }
            catch
            {
                log.LogMessage("is user sysadmin threw exception!");
                isAdmin = false;
            }

            log.LogMessage($"Checking if user is a member of the sysadmin role. Result: {isAdmin.ToString()}");

            if (!isAdmin)
            {
                SetValidationMessage(Properties.Resources.SqlUserMustBeSysadmin);
                return false;
            }

            return true;
        }

        public void SetValidationMessage(string message)
        {
            // Queued on the dispatcher. Calls from one thread run in order, so a clear followed by
            // a message leaves the message showing.
            this.Dispatcher.BeginInvoke(new Action(() => tbkValidationMessage.Text = message));
        }

        private void Info_Click(object sender, RoutedEventArgs e)
        {
            databaseDialog.ShowDialog();
        }

        private void TestLogin_Click(object sender, RoutedEventArgs e)
        {
            TestLogin();
        }

        /// <summary>
        /// Runs the same credential and connection checks as IsValid but skips the removal count
        /// and the sysadmin check. On success it refreshes the lists, which now fill because
        /// sqlConnected is true.
        /// </summary>
        private void TestLogin()
        {
            SetValidationMessage(string.Empty);

            if (!WindowsAuth)
            {
                if (string.IsNullOrWhiteSpace(txtUsername.Text) || string.IsNullOrWhiteSpace(txtPassword.Password))
                {
                    log.LogMessage("user has not entered user/pass as windowsAuth is unchecked");
                    SetValidationMessage(Properties.Resources.EnterSqlCredentials);
                    return;
                }
            }

            Model = WindowsAuth ?
                new SqlCredential(tbkServerName.Text) :
                new SqlCredential(tbkServerName.Text, txtUsername.Text, txtPassword.Password);

            var result = Model.TryValidate();
            if (!result.IsSuccess)
            {
                log.LogMessage("sql credential model is not validated");
                SetValidationMessage(result.Results.OfType<FailedResult>().First().Message);
                return;
            }

            // Basically do just what IsValid does, but setting the db's based off connection test result and not user credential fill in.
            try
            {
                sqlConnected = conn.TestConnection(Model);
            }
            catch
            {
                log.LogMessage("Testing database connection threw exception!");
                sqlConnected = false;
            }

            log.LogMessage($"Test Login result: {sqlConnected}");

            if (!sqlConnected)
            {
                SetValidationMessage(Properties.Resources.SqlConnectionError);
                return;
            }

            SetDatabases();
        }

        /// <summary>
        /// Get database descriptions based on name in resx file.
        /// Update this if new db added.
        /// </summary>
        /// <param name="name">Database name</param>
        /// <returns></returns>
        private string GetDatabaseDescription(string name)
        {
            // Maps a database name to its localized description prefixed with " : ", which callers
            // replace to suit the list or the tooltip. The last two cases also append the removal
            // recommendation. Unknown names are logged and return an empty string.
            switch (name)
            {
                case "GarvevexSCT": return $" : {Properties.Resources.GarvevexSCT}";
                case "ActionQueueSCT": return $" : {Properties.Resources.ActionQueueSCT}";
                case "SCTTranslationDictionary": return $" : {Properties.Resources.SCTTranslationDictionary}";
                case "SCTPro": return $" : {Properties.Resources.SCTPro}";
                case "JALBERIOAuditTrails": return $" : {Properties.Resources.JALBERIOAuditTrails}";
                case "JALBERIOEvents": return $" : {Properties.Resources.JALBERIOEvents}";
                case "JALBERIOHistorianDB": return $" : {Properties.Resources.JALBERIOHistorianDB}";
                case "JALBERIOItemAnnotation": return $" : {Properties.Resources.JALBERIOItemAnnotation}";
                case "JALBERIOReportingDB": return $" : {Properties.Resources.JALBERIOReportingDB}";
                case "GarvevexIII": return $" : {Properties.Resources.GarvevexIII}";
                case "GarvevexReporting": return $" : {Properties.Resources.GarvevexReporting}";
                case "GarvevexTranslationDictionary": return $" : {Properties.Resources.GarvevexTranslationDictionary}";
                case "SpacesAuthorization": return $" : {Properties.Resources.SpacesAuthorization}";
                case "Site Semantic Database": return $" : {Properties.Resources.Site_Semantic_Database}";
                case "XMS": return $" : {Properties.Resources.XMS}";
                case "GarvevexFault": return $" : {Properties.Resources.GarvevexFault}";
                case "GarvevexFaultTriage": return $" : {Properties.Resources.GarvevexFaultTriage}";
                case "GarvevexValue": return $" : {Properties.Resources.GarvevexValue}";
                case "FDB_Control": return $" : {Properties.Resources.FDB_Control} {Properties.Resources.RemovingIsRecommended}";
                case "CCT_DB": return $" : {Properties.Resources.CCT_DB} {Properties.Resources.RemovingIsRecommended}";
                default:
                    log.LogMessage($"could not find translation for key '{name}'");
                    return "";
            }
        }
    }
}
