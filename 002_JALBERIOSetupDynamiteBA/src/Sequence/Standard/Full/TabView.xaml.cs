/*
 * Builds the tabbed settings page of the standard install from the customization data and turns
 * the user's entries into bundle variables. Each configured tab becomes a TabItem. Its header
 * holds the tab name and a hidden warning image, and its body stacks one validating view per
 * recognized view description. Tabs that get no views are left out. Each added view is stored with
 * its tab, so IsValid can check every view, copy valid settings into engine variables through
 * SetEngineArguments, flag tabs with problems, and finally cross-check where the database and
 * reporting servers are. Both the Install button and StandardStrategy.Install go through IsValid
 * before starting an install.
 */
using JALBERIO.Setup.DynamiteBA.UserInterface;
using JALBERIO.Setup.Stick;
using JALBERIO.Setup.Stick.SQL;
using JALBERIO.Setup.Stick.UI;
using JALBERIO.Setup.Stick.UI.Views;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media.Imaging;

namespace JALBERIO.Setup.DynamiteBA.Sequence.Standard.Full
{
    public partial class TabView : UserControl, IViewWithModel<StandardModel>
    {
        private StandardStrategy strategy;
        private Customizations customizations;
        /// <summary>
        /// Maps each validating view to the tab that contains it; several views may share one tab,
        /// and SetTabFlag uses that tab to show the warning.
        /// </summary>
        private Dictionary<IViewWithValidation, TabItem> views;
        private IEngine engine;
        private ILog log;
        private ISqlServerConnector conn;
        /// <summary>
        /// Holds only the tabs that received at least one view, and is bound as the tab control's
        /// data context.
        /// </summary>
        private List<TabItem> tabItems;
        public bool HasSqlConnection { get; private set; }
        /// <summary>
        /// Server name read from the DbServerName engine variable; it is passed to the upgrade
        /// connection view when server selection is disabled.
        /// </summary>
        private string dbInstanceName = string.Empty;

        public StandardModel Model { get; private set; }

        public TabView(
            StandardStrategy strategy, 
            IEngine engine, 
            StandardModel Model, 
            ILog log,
            Customizations customizations,
            ISqlServerConnector conn)
        {
            InitializeComponent();
            this.strategy = strategy;
            this.engine = engine;
            this.Model = Model;
            this.log = log;
            this.customizations = customizations;
            this.conn = conn;
            if (engine.StringVariables.Contains("DbServerName"))
            {
                dbInstanceName = engine.StringVariables["DbServerName"];
            }

            views = new Dictionary<IViewWithValidation, TabItem>();
            // Tabs must be built before the IsValid call below, because IsValid walks both
            // tabItems and views.
            InitializeTabs();

            if (customizations.ProductLogoFile != null)
            {
                // The logo path must be an absolute URI; with UriKind.Absolute, a relative path
                // makes the Uri constructor throw.
                this.logo.Source = new BitmapImage(new Uri(customizations.ProductLogoFile, UriKind.Absolute));
            }
            else
            {
                log.LogMessage("no product logo found");
            }
            // Validating at construction shows or hides the warning flags for the initial values
            // and already writes the valid settings into engine variables.
            IsValid();
        }

        private void InitializeTabs()
        {
            tabItems = new List<TabItem>();
            this.tabs.DataContext = tabItems;

            foreach (TabData td in this.customizations.UIData.Tabs)
            {
                Grid header = new Grid();
                // The header has two columns: 90 units for the title and 40 units for the warning
                // image that SetTabFlag toggles.
                header.ColumnDefinitions.Add(new ColumnDefinition() { Width = new GridLength(90) });
                header.ColumnDefinitions.Add(new ColumnDefinition() { Width = new GridLength(40) });

                TabItem tabItem = new TabItem();

                TextBlock tabTitle = new TextBlock()
                {
                    Text = td.Name,
                };
                
                Image warning = new Image();
                warning.Source = new BitmapImage(new Uri("../../Images/warning.png", UriKind.Relative));
                warning.HorizontalAlignment = HorizontalAlignment.Right;
                warning.Margin = new Thickness(0, 0, 0, 10);
                // Hidden keeps the image's layout space reserved, so the header does not resize
                // when the flag is shown.
                warning.Visibility = Visibility.Hidden;

                Grid.SetColumn(tabTitle, 0);
                header.Children.Add(tabTitle);
                Grid.SetColumn(warning, 1);
                header.Children.Add(warning);

                tabItem.Header = header;

                StackPanel sp = new StackPanel();

				foreach (IViewData dataObject in td.Views)
				{
                    // This placeholder is used only if a recognized view type replaces it;
                    // unrecognized entries leave viewWithValidation null and are skipped below.
                    UIElement element = new UIElement();
                    IViewWithValidation viewWithValidation = null;

                    if (dataObject.GetType().Equals(typeof(SQLConnectionViewData)))
                    {
                        SQLConnectionViewData dbData = (SQLConnectionViewData)dataObject;

                        // When the server cannot be chosen, the upgrade view is pinned to the
                        // DbServerName value, and SetEngineArguments later writes its values to
                        // the SQLSERVER, SQLUSER and SQLPASSWORD variables.
                        if (!dbData.CanSelectServer)
                        {
                            UpgradeDatabaseConnectionView dtb = new UpgradeDatabaseConnectionView(
                                log,
                                dbInstanceName,
                                conn,
                                new string[] { "SQLSERVER" },
                                new string[] { "SQLUSER" },
                                new string[] { "SQLPASSWORD" },
                                dbData.SupportedSql,
                                dbData.TcpIpProtocolRequired,
                                dbData.SqlBrowserServiceRequired
                                );
                            element = dtb;
                            viewWithValidation = dtb;
                        }
                        else
                        {
                            // Remote servers are allowed for RemoteType.Yes, or for ServerOnly
                            // when the environment reports a server OS; for example, ServerOnly on
                            // a client OS gives false.
                            bool remote = dbData.Remote == SQLConnectionViewData.RemoteType.Yes ||
                                            (dbData.Remote == SQLConnectionViewData.RemoteType.ServerOnly &&
                                                Model.Environment.IsServerOs);
                            DatabaseConnectionView dtb = new DatabaseConnectionView(log, Model.SqlInstances, conn, remote,
                            dbData.TcpIpProtocolRequired, dbData.SqlBrowserServiceRequired, Model.Environment, dbData.SupportedSql);
                            element = dtb;
                            viewWithValidation = dtb;
                        }
                    }
                    else if (dataObject.GetType().Equals(typeof(CustomPath)))
                    {
                        InstallPathView ipv = new InstallPathView(log, Model.InstallDirectory, engine.Bundle.TotalInstalledSize, false);
                        element = ipv;
                        viewWithValidation = ipv;
                    }
                    else if (dataObject.GetType().Equals(typeof(CustomSite)))
                    {
                        SiteSelectorView ssv = new SiteSelectorView(Model.Sites);
                        element = ssv;
                        viewWithValidation = ssv;
                    }
                    else if (dataObject.GetType().Equals(typeof(MarsConnectionViewData)))
                    {
                        MarsConnectionViewData mtd = (MarsConnectionViewData)dataObject;
                        // The reporting view receives only the instance names of the detected SQL
                        // instances.
                        ReportingConnectionView rcv = new ReportingConnectionView(log, Model.Environment,
                            Model.SqlInstances.Select(x => x.InstanceName).ToArray(), conn, mtd.SupportedSql);
                        element = rcv;
                        viewWithValidation = rcv;
                    }

					// Entries of unrecognized types are dropped here, so they neither appear on
					// the tab nor take part in validation.
					if (viewWithValidation != null)
					{
						this.views.Add(viewWithValidation, tabItem);
						sp.Children.Add(element);
					}
                }

                StackPanel b = new StackPanel();
                b.Margin = new Thickness(10, 10, 0, 0);
                b.Children.Add(sp);

                tabItem.Content = b;
                
                // Tabs whose descriptions produced no view are not added to tabItems, so they
                // never appear in the tab control or in the flag resets.
                if (sp.Children.Count > 0)
                {
                    this.tabItems.Add(tabItem);
                }
            }
        }

        private void btnInstall_Click(object sender, RoutedEventArgs e)
        {
            // The wait cursor covers validation, which may do a DNS lookup, and the start of the
            // install; it is cleared afterwards whatever IsValid returns.
            Mouse.OverrideCursor = Cursors.Wait;
            if (IsValid())
            {
                strategy.Execute(LaunchAction.Install);
            }
            Mouse.OverrideCursor = null;
        }

        /// <summary>
        /// Returns true only when every registered view validates and, if both a
        /// DatabaseConnectionView and a ReportingConnectionView exist with the reporting install
        /// chosen, the reporting credential is present and both servers are on the same side,
        /// either both local or both remote. As side effects, warning flags are reset and set
        /// again, and each valid view's settings are written to engine variables even when the
        /// overall result is false.
        /// </summary>
        public bool IsValid()
        {
            bool isValid = true;
            bool hasDb = false;
            bool hasMars = false;

            KeyValuePair<DatabaseConnectionView, TabItem> db = new KeyValuePair<DatabaseConnectionView, TabItem>();
            
            KeyValuePair<ReportingConnectionView, TabItem> mars =
                new KeyValuePair<ReportingConnectionView, TabItem>();

            foreach (TabItem t in tabItems)
            {
                // Every flag is reset first, so that only the tabs failing this pass end up
                // marked.
                SetTabFlag(t, Visibility.Hidden);
            }
 
            foreach (KeyValuePair<IViewWithValidation, TabItem> item in views)
            {
                // This is an exact type match, so an UpgradeDatabaseConnectionView is not counted
                // as a database view and the locality cross-check below does not apply to it; if
                // several views match, the last one visited is kept.
                if (item.Key.GetType() == typeof(DatabaseConnectionView))
                {
                    hasDb = true;
                    db = new KeyValuePair<DatabaseConnectionView,TabItem>(
                        (DatabaseConnectionView)item.Key, item.Value);
                }
                else if (item.Key.GetType() == typeof(ReportingConnectionView))
                {
                    hasMars = true;
                    mars = new KeyValuePair<ReportingConnectionView, TabItem>(
                        (ReportingConnectionView)item.Key, item.Value);
                }

                if (item.Key.IsValid())
                {
                    // A valid view pushes its values into engine variables immediately, before the
                    // remaining views are checked.
                    SetEngineArguments(item.Key);
                }
                else
                {
                    //Make the flag flip to show that there is something wrong with the tab.
                    SetTabFlag(item.Value, Visibility.Visible);
                    isValid = false;
                }
            }

            if (hasDb && hasMars)
            {
                if (mars.Key.Model.InstallMars)
                {
                    if (mars.Key.Model.Credential == null)
                    {
                        // A missing credential fails validation without a log message or a tab
                        // flag.
                        return false;
                    }
                
                    // For example, a database on "localhost\SQLEXPRESS" with the reporting
                    // credential on another machine's name fails here; the message is shown on the
                    // reporting view and its tab is flagged.
                    if (DatabaseIsLocal(db.Key.Model) &&
                    !DatabaseIsLocal(mars.Key.Model.Credential))
                    {
                        string msg = Properties.Resources.LocalSctRequiredForLocalDb;
                        log.LogMessage(msg);
                        mars.Key.SetValidationMessage(msg);
                        this.SetTabFlag(mars.Value, Visibility.Visible);
                        return false;
                    }

                    // The reverse mismatch, a remote database with a local reporting server, fails
                    // the same way with its own message.
                    if (!DatabaseIsLocal(db.Key.Model) &&
                        DatabaseIsLocal(mars.Key.Model.Credential))
                    {
                        string msg = Properties.Resources.RemoteSctRequiredForRemoteDb;
                        log.LogMessage(msg);
                        mars.Key.SetValidationMessage(msg);
                        this.SetTabFlag(mars.Value, Visibility.Visible);
                        return false;
                    }
                }
            }

            return isValid;
        }

        public bool ShouldShowTabView()
        {
            // True when at least one recognized view was built, whether or not it is valid.
            return views.Count > 0;
        }

        /// <summary>
        /// Sets the visibility of the tab flag to the expected value for the supplied TabItem
        /// </summary>
        /// <param name="tab">Tab to change</param>
        /// <param name="visibility">Visibility setting to apply</param>
        public void SetTabFlag(TabItem tab, Visibility visibility)
        {
            // Assumes the header is the Grid built in InitializeTabs; any other header type makes
            // the cast throw.
            foreach (UIElement e in ((Grid)tab.Header).Children)
            {
                if (e.GetType().Equals(typeof(Image)))
                {
                    ((Image)e).Visibility = visibility;
                }
            }
        }

        public void SetValidationMessage(string message)
        {
        }

        /// <summary>
        /// Copies one view's settings into bundle variables, choosing the branch by the view's
        /// exact runtime type; views of any other type change nothing.
        /// </summary>
        public void SetEngineArguments(IView view)
        {
            if (view.GetType().Equals(typeof(InstallPathView)))
            {
                this.engine.StringVariables["PDIR"] =
                    ((InstallPathView)view).Model.FullName;
            }
            else if (view.GetType().Equals(typeof(DatabaseConnectionView)))
            {
                DatabaseConnectionView dcView = (DatabaseConnectionView)view;
                // Using an existing server turns off the SqlExpress package. Credentials are
                // written only for SQL authentication, so with Windows authentication SQLUSER and
                // SQLPASSWORD keep whatever values they already had.
                if (!dcView.InstallSqlExpress)
                {
                    this.engine.DisablePackage("SqlExpress");
                    if (!dcView.Model.UseWindowsAuth)
                    {
                        this.engine.StringVariables["SQLUSER"] = dcView.Model.Username;
                        this.engine.StringVariables["SQLPASSWORD"] = dcView.Model.Password;
                    }
                    this.engine.StringVariables["SQLSERVER"] = dcView.Model.ServerName;
                }
                else
                {
                    // Choosing to install SQL Express only sets the SqlExpress numeric variable to
                    // 1; SQLSERVER is left untouched.
                    this.engine.NumericVariables["SqlExpress"] = (long)1;
                }
            }
            else if (view.GetType().Equals(typeof(UpgradeDatabaseConnectionView)))
            {
                // The variable-name lists come from the view's constructor; for the view built in
                // InitializeTabs they are the single names SQLSERVER, SQLUSER and SQLPASSWORD.
                UpgradeDatabaseConnectionView dcView = (UpgradeDatabaseConnectionView)view;
                
                this.engine.DisablePackage("SqlExpress");
                if (!dcView.Model.UseWindowsAuth)
                {
                    foreach (string uv in dcView.UsernameVariables)
                    {
                        this.engine.StringVariables[uv] = dcView.Model.Username;
                    }
                    foreach (string pv in dcView.PasswordVariables)
                    {
                        this.engine.StringVariables[pv] = dcView.Model.Password;
                    }
                }

                foreach (string dv in dcView.DatabaseVariables)
                {
                    this.engine.StringVariables[dv] = dcView.Model.ServerName;
                }
            }
            else if (view.GetType().Equals(typeof(SiteSelectorView)))
            {
                this.engine.StringVariables["SITENAME"] = ((SiteSelectorView)view).Model;
            }
            else if (view.GetType().Equals(typeof(ReportingConnectionView)))
            {
                ReportingConnectionView rcView = (ReportingConnectionView)view;
                // When reporting is installed, Mars is set to 1, and the SSRS instance, the
                // reporting server, the archive database and, for SQL authentication, the
                // credentials are written; otherwise the Mars package is disabled.
                if (rcView.Model.InstallMars)
                {
                    this.engine.NumericVariables["Mars"] = (long)1;
                    this.engine.StringVariables["SSRSINSTANCE"] = rcView.Model.SsrsInstance.InstanceName;
                    this.engine.StringVariables["SCTSQLSERVER"] = rcView.Model.Credential.ServerName;
                    this.engine.StringVariables["SCTARCHIVE"] = rcView.Model.SctArchiveDatabase;
                    if (!rcView.Model.Credential.UseWindowsAuth)
                    {
                        this.engine.StringVariables["SCTSQLUSER"] = rcView.Model.Credential.Username;
                        this.engine.StringVariables["SCTSQLPASSWORD"] = rcView.Model.Credential.Password;
                    }
                }
                else
                {
                    this.engine.DisablePackage("Mars");
                }
            }
        }
        
        private bool DatabaseIsLocal(SqlCredential sql)
        {
            // Only the host part before the first backslash is compared; for example,
            // "MYPC\SQLEXPRESS" becomes "MYPC", which matches when the machine name is MYPC.
            string database = sql.ServerName.Split('\\')[0];

            // These are exact string comparisons, so the host must match one of these spellings
            // character for character.
            if (database == "(local)" ||
                database == "localhost" ||
                database == System.Environment.MachineName ||
                IsLocalIpAddress(database) ||
                database == ".")
            {
                log.LogMessage("Local instance of SQL Server detected");
                return true;
            }
            return false;
        }
        
        private bool IsLocalIpAddress(string input)
        {
            // Resolves this machine's own host name through DNS and compares each returned
            // address, in string form, with the input; a host name such as "db01" never matches
            // here.
            IPAddress[] localIPs = Dns.GetHostEntry(Dns.GetHostName()).AddressList;

            foreach (IPAddress address in localIPs)
            {
                if (address.ToString() == input)
                {
                    return true;
                }
            }
            return false;
        }
    }
}
