/*
 * Builds the interactive upgrade screen from the customization tabs, turning SQL connection,
 * network adapter and advanced feature entries into concrete views. Tabs end up with no views when
 * none of their entries are of these types, and such tabs are left out. Each created view is
 * stored with its tab, so validation can show a warning icon in the header of whichever tab holds
 * an invalid view. Clicking upgrade validates every view, writes the values of valid views into
 * engine variables through SetEngineArguments, and on full success asks the strategy to install. A
 * database server name left in the engine by the previous installation locks the SQL instance
 * choice.
 */
using JALBERIO.Setup.DynamiteBA.Properties;
using JALBERIO.Setup.DynamiteBA.UserInterface;
using JALBERIO.Setup.Stick;
using JALBERIO.Setup.Stick.SQL;
using JALBERIO.Setup.Stick.UI;
using JALBERIO.Setup.Stick.UI.Views;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media.Imaging;

namespace JALBERIO.Setup.DynamiteBA.Sequence.Upgrade.Full
{
    public partial class TabView : UserControl, IViewWithModel<UpgradeModel>, IViewWithValidation
    {
        private UpgradeStrategy strategy;
        private Customizations customizations;
        /// <summary>
        /// Keys are the created views and values the tab each sits on; IsValid walks this to
        /// validate views and flag their tabs.
        /// </summary>
        private Dictionary<IViewWithValidation, TabItem> views;
        private IEngine engine;
        private ILog log;
        private ISqlServerConnector conn;
        private IProgressView progressView;
        /// <summary>
        /// Holds only tabs that received at least one view, and is also the data context of the tab
        /// control.
        /// </summary>
        private List<TabItem> tabItems;

        public bool HasSqlConnection { get; private set; }

        public UpgradeModel Model { get; private set; }

        /// <summary>
        /// Stays null unless the engine already has DbServerName; when non-empty, the SQL tab shows
        /// a locked-instance view instead of a server picker.
        /// </summary>
        private string dbInstanceName;
        private string sctDbInstanceName;

        public TabView(UpgradeStrategy strategy, IEngine engine, UpgradeModel Model, ILog log, Customizations customizations, ISqlServerConnector conn, IProgressView progressView)
        {
            InitializeComponent();
            this.strategy = strategy;
            this.engine = engine;
            this.Model = Model;
            this.log = log;
            this.customizations = customizations;
            this.conn = conn;
            this.progressView = progressView;

            // Contains is checked first so a missing variable leaves the field null rather than
            // reading an absent entry.
            if (engine.StringVariables.Contains("DbServerName"))
            {
                dbInstanceName = engine.StringVariables["DbServerName"];
            }

            if (engine.StringVariables.Contains("SctDbServerName"))
            {
                sctDbInstanceName = engine.StringVariables["SctDbServerName"];
            }

            views = new Dictionary<IViewWithValidation, TabItem>();

            // This must run after dbInstanceName is read, because InitializeTabs chooses the SQL
            // view type from it.
            InitializeTabs();

            // Load Logo
            if (customizations.ProductLogoFile != null)
            {
                // ProductLogoFile is treated as an absolute URI; a relative path here would make
                // the Uri constructor throw.
                logo.Source = new BitmapImage(new Uri(customizations.ProductLogoFile, UriKind.Absolute));
            }
            else
            {
                log.LogMessage("no product logo found");
            }
        }

        private void InitializeTabs()
        {
            tabItems = new List<TabItem>();
            tabs.DataContext = tabItems;
            foreach (var tab in customizations.UIData.Tabs)
            {
                // The header is a two-column grid, 100 units for the tab name and 40 for the
                // warning icon; SetTabFlag depends on the header being this Grid.
                var stackPanel = new Grid();
                stackPanel.ColumnDefinitions.Add(new ColumnDefinition { Width = new GridLength(100.0) });
                stackPanel.ColumnDefinitions.Add(new ColumnDefinition { Width = new GridLength(40.0) });

                var tabItem = new TabItem();
                var txt = new TextBlock();
                txt.Text = tab.Name;

                var img = new Image();
                img.Source = new BitmapImage(new Uri("../../Images/warning.png", UriKind.Relative));
                img.HorizontalAlignment = HorizontalAlignment.Right;
                img.Margin = new Thickness(0, 0, 0, 10);
                // The icon stays hidden until IsValid finds an invalid view on this tab.
                img.Visibility = Visibility.Hidden;

                Grid.SetColumn(txt, 0);
                stackPanel.Children.Add(txt);
                Grid.SetColumn(img, 1);
                stackPanel.Children.Add(img);
                tabItem.Header = stackPanel;

                var viewPanel = new StackPanel();

                foreach (var view in tab.Views)
                {
                    // Only a non-null vwv causes c to be added, so view entries of any other type
                    // are skipped silently.
                    UIElement c = new UIElement();
                    IViewWithValidation vwv = null;

                    SQLConnectionViewData connServerData = null;

                    if (view.GetType().Equals(typeof(SQLConnectionViewData)))
                    {
                        connServerData = (SQLConnectionViewData)view;
                        // The selectable server list is used only when the customization allows
                        // choosing a server and no previous instance name exists; otherwise,
                        // including when CanSelectServer is false, the locked view is built.
                        if (connServerData.CanSelectServer && string.IsNullOrEmpty(dbInstanceName))
                        { 
                            bool remoteEnabled = false;
                            // Remote servers are allowed when Remote is Yes, or when it is
                            // ServerOnly and the OS is a server edition; ServerOnly on a client OS
                            // gives false.
                            remoteEnabled = (connServerData.Remote == SQLConnectionViewData.RemoteType.Yes || (connServerData.Remote == SQLConnectionViewData.RemoteType.ServerOnly && Model.Environment.IsServerOs));
                            var v = new DatabaseConnectionView(log, Model.SqlInstances, conn, remoteEnabled,
                                                               connServerData.TcpIpProtocolRequired, connServerData.SqlBrowserServiceRequired, Model.Environment, connServerData.SupportedSql, false); // No SQLExpress on standard upgrade

                            c = v;
                            vwv = v;
                        }                        
                        else // Instance name is locked
                        {
                            // The locked view gets the previous instance name plus the engine
                            // variable names SQLSERVER, SQLUSER and SQLPASSWORD that
                            // SetEngineArguments later fills from its model.
                            var v = new UpgradeDatabaseConnectionView(log, dbInstanceName, conn, new[] { "SQLSERVER" }, new[] { "SQLUSER" }, new[] { "SQLPASSWORD" },
                                                                 connServerData.SupportedSql, connServerData.TcpIpProtocolRequired, connServerData.SqlBrowserServiceRequired);
                            c = v;
                            vwv = v;
                        }
                    }
                    else if (view.GetType() == typeof(NetworkAdapterData))
                    {
                        // The selector lists the adapters the strategy detected and preselects the
                        // adapter rebuilt from the previous install's engine variables.
                        var v = new NetworkSelectorView(strategy.NetworkAdapters, strategy.PreviousNetworkAdapter);

                        c = v;
                        vwv = v;
                    }
                    else if (view.GetType().Equals(typeof(AdvancedFeatureData)))
                    {
                        // The advanced features view is always created for the Install action,
                        // even on this upgrade screen.
                        var v = new AdvancedFeaturesView(Microsoft.Tools.WindowsInstallerXml.Bootstrapper.LaunchAction.Install, log);
                        c = v;
                        vwv = v;
                    }

                    if (vwv != null)
                    {
                        views.Add(vwv, tabItem);
                        viewPanel.Children.Add(c);
                    }
                }

                var tabContainer = new StackPanel();
                tabContainer.Margin = new Thickness(10, 10, 0, 0);
                tabContainer.Children.Add(viewPanel);

                tabItem.Content = tabContainer;

                // A tab whose entries produced no views is dropped, so an upgrade with no
                // supported views shows no tabs at all.
                if (viewPanel.Children.Count > 0)
                {
                    tabItems.Add(tabItem);
                }
            }
        }

        private void btnUpgrade_Click(object sender, RoutedEventArgs e)
        {
            // A wait cursor covers both validation and Install, and is cleared afterwards whatever
            // IsValid returns.
            Mouse.OverrideCursor = Cursors.Wait;
            if (IsValid())
            {
                strategy.Install();
            }
            Mouse.OverrideCursor = null;
        }

        public bool IsValid()
        {
            // All warning icons are hidden first so flags from an earlier failed attempt do not
            // linger on tabs that are now valid.
            bool isValid = true;
            UpgradeDatabaseConnectionView DatabaseView = null;
            foreach (var tab in tabItems)
            {
                SetTabFlag(tab, Visibility.Hidden);
            }

            foreach (var view in views)
            {

                if (view.Key.GetType() == typeof(UpgradeDatabaseConnectionView))
                {
                    DatabaseView = (UpgradeDatabaseConnectionView)view.Key;
                }
                // Valid views write their engine variables at once, even when a later view fails,
                // so a false result can leave some variables already updated.
                if (view.Key.IsValid())
                {
                    SetEngineArguments(view.Key);
                }
                else
                {
                    SetTabFlag(view.Value, Visibility.Visible);
                    isValid = false;
                }
            }
           
            // The SQL version warning is set whenever a locked database view exists, independent
            // of whether validation passed.
            if (DatabaseView != null)
            {
                progressView.SetMessage(DynamiteBA.Properties.Resources.SqlVersionWarning);
            }

            return isValid;
        }

        /// <summary>
        /// True when at least one supported view was created, which also means at least one tab was
        /// added.
        /// </summary>
        public bool ShouldShowTabView()
        {
            return views.Count > 0;
        }
        public void SetTabFlag(TabItem tab, Visibility visibility)
        {
            // The cast assumes the header built in InitializeTabs; only its Image child changes
            // visibility, not the name text.
            foreach (UIElement e in ((Grid)tab.Header).Children)
            {
                if (e.GetType().Equals(typeof(Image)))
                {
                    ((Image)e).Visibility = visibility;
                }
            }
        }

        public void SetValidationMessage(String message)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Was previously within each individual view.
        /// </summary>
        /// <param name="view"></param>
        public void SetEngineArguments(IView view)
        {
            // Dispatch uses exact runtime types, matching the view classes created in
            // InitializeTabs.
            if (view.GetType().Equals(typeof(UpgradeDatabaseConnectionView)))
            {
                // A locked instance means an existing server is reused, so SqlExpress is always
                // disabled on this path.
                engine.DisablePackage("SqlExpress");
                var dbView = (UpgradeDatabaseConnectionView)view;

                // With Windows authentication no username or password variables are written, so
                // any earlier values stay in the engine.
                if (!dbView.Model.UseWindowsAuth)
                {
                    foreach (var variable in dbView.UsernameVariables)
                    {
                        engine.StringVariables[variable] = dbView.Model.Username;
                    }
                    foreach (var variable in dbView.PasswordVariables)
                    {
                        engine.StringVariables[variable] = dbView.Model.Password;
                    }
                }
                foreach (var variable in dbView.DatabaseVariables)
                {
                    engine.StringVariables[variable] = dbView.Model.ServerName;
                }
                // The model value is reduced to 0 or 1, so any non-zero value becomes 1.
                engine.NumericVariables["INSTALLSQLCONFIGHELPER"] = dbView.Model.InstanceIsLocalAndDefaultOrNoSQLInstalled != 0 ? 1 : 0;
            }
            else if (view.GetType() == typeof(DatabaseConnectionView))
            {
                var dbView = (DatabaseConnectionView)view;

                // SplitInstall and SetActorModel set up overrides for the value of NoSqlInstances
                if (!dbView.NoSqlInstances || dbView.IsSplitInstall)
                {
                    // SqlExpress is disabled and the server details written when instances exist
                    // or the install is split; only when neither holds does the else branch enable
                    // it.
                    engine.DisablePackage("SqlExpress");

                    if (!dbView.Model.UseWindowsAuth)
                    {
                        engine.StringVariables["SQLUSER"] = dbView.Model.Username;
                        engine.StringVariables["SQLPASSWORD"] = dbView.Model.Password;
                    }
                    engine.StringVariables["SQLSERVER"] = dbView.Model.ServerName;
                }
                else
                {
                    // When SqlExpress is enabled, no SQLSERVER, SQLUSER or SQLPASSWORD values are
                    // written by this view.
                    engine.EnablePackage("SqlExpress");
                }
                engine.NumericVariables["INSTALLSQLCONFIGHELPER"] = dbView.Model.InstanceIsLocalAndDefaultOrNoSQLInstalled != 0 ? 1 : 0;
            }
            else if (view.GetType() == typeof(NetworkSelectorView))
            {
                engine.StringVariables["NETADAPTERNAME"] = ((NetworkSelectorView)view).Model.Name;
                engine.StringVariables["MACADDRESS"] = ((NetworkSelectorView)view).Model.MacAddress;
                engine.StringVariables["IPADDRESS"] = ((NetworkSelectorView)view).Model.IpAddress;
                // IsDhcpEnabled is reduced to 0 or 1 in the same way as INSTALLSQLCONFIGHELPER.
                engine.NumericVariables["ISDHCPENABLED"] = ((NetworkSelectorView)view).Model.IsDhcpEnabled != 0 ? 1 : 0;
            }
            else if (view.GetType().Equals(typeof(AdvancedFeaturesView)))
            {
                // When DONOTINSTALLNGEREG exists and equals 1 as a long, the view's choices are
                // ignored: standalone Linux services are turned off, the Linux password cleared,
                // DONOTINSTALLNGE set to 1, and the method returns.
                if (engine.NumericVariables.Contains("DONOTINSTALLNGEREG"))
                {
                    if (engine.NumericVariables["DONOTINSTALLNGEREG"].Equals(1L))
                    {
                        engine.NumericVariables["INSTALLSTANDALONELINUXSERVICES"] = 0;
                        engine.StringVariables["LINUXPASSWORD"] = String.Empty;
                        engine.NumericVariables["DONOTINSTALLNGE"] = 1;
                        return;
                    }
                }
                // Without that override, the three variables come straight from the view model,
                // with the two flags reduced to 0 or 1.
                engine.NumericVariables["INSTALLSTANDALONELINUXSERVICES"] = ((AdvancedFeaturesView)view).Model.InstallFeaturesStandalone != 0 ? 1 : 0;
                engine.StringVariables["LINUXPASSWORD"] = ((AdvancedFeaturesView)view).Model.Password;
                engine.NumericVariables["DONOTINSTALLNGE"] = ((AdvancedFeaturesView)view).Model.InstallWindowsOnly != 0 ? 1 : 0;
            }
        }
    }
}
