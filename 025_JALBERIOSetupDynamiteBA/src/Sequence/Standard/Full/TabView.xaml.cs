/*
 * Builds the install tab page from the customization data and turns the user's entries into engine
 * variables. The constructor reads engine and model state, then InitializeTabs makes one tab per
 * TabData, fills it with a validating view for each recognised view data type and records in views
 * which tab holds each view; tabs that got no view are left out. Clicking Install runs IsValid,
 * which checks every view, flags the tabs of invalid ones with a warning icon and hands each valid
 * view to SetEngineArguments. strategy.Install runs only when all views pass.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media.Imaging;
using System.Windows.Threading;
using JALBERIO.Setup.Stick;
using JALBERIO.Setup.Stick.Network;
using JALBERIO.Setup.Stick.UI;
using JALBERIO.Setup.Stick.UI.Views;
using JALBERIO.Setup.Stick.SQL;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using JALBERIO.Setup.DynamiteBA.UserInterface;

namespace JALBERIO.Setup.DynamiteBA.Sequence.Standard.Full
{
    public partial class TabView : System.Windows.Controls.UserControl, IViewWithModel<StandardModel>, IViewWithValidation
    {
        private JALBERIO.Setup.Stick.IEngine engine;
        private JALBERIO.Setup.Stick.ILog log;
        private StandardStrategy strategy;
        private Customizations customizations;
        /// <summary>
        /// Maps each created view to the tab that holds it, and IsValid walks it to validate views
        /// and flag their tabs. Every tab in it is also in tabItems, because a view is recorded
        /// only together with its element on that tab.
        /// </summary>
        private Dictionary<IViewWithValidation, TabItem> views;
        private ISqlServerConnector conn;
        private IProgressView progressView;
        /// <summary>
        /// Tabs shown in the control; a tab is listed only if at least one view was placed on it.
        /// </summary>
        private List<TabItem> tabItems;
        /// <summary>
        /// Server name handed to UpgradeDatabaseConnectionView; it stays localhost unless the
        /// engine has a DbServerName variable.
        /// </summary>
        private string dbInstanceName = "localhost";

        public TabView(StandardStrategy strategy, IEngine engine, StandardModel Model, ILog log, Customizations customizations, ISqlServerConnector conn, IProgressView progressView)
        {
            // InitializeComponent must run first because InitializeTabs and the logo code use the
            // XAML elements tabs and logo, and Model must be set before InitializeTabs, which
            // reads it.
            InitializeComponent();
            this.strategy = strategy;
            this.engine = engine;
            this.Model = Model;
            this.log = log;
            this.customizations = customizations;
            this.conn = conn;
            this.progressView = progressView;

            if (engine.StringVariables.Contains("DbServerName"))
            {
                this.dbInstanceName = engine.StringVariables["DbServerName"];
            }
            views = new Dictionary<IViewWithValidation, TabItem>();
            InitializeTabs();

            // The logo path is parsed as an absolute URI, so a relative path makes the Uri
            // constructor throw; a null path only logs a message.
            if (customizations.ProductLogoFile != null)
            {
                logo.Source = new BitmapImage(new Uri(customizations.ProductLogoFile, UriKind.Absolute));
            }
            else
            {
                log.LogMessage("no product logo found");
            }
        }

        public StandardModel Model
        {
            get;
            private set;
        }

        /// <summary>
        /// Runs once from the constructor. For each TabData it builds a two-column header with the
        /// name at 100 pixels and a warning icon at 40, stacks the views for that tab, and adds the
        /// tab to tabItems only if at least one view was made.
        /// </summary>
        private void InitializeTabs()
        {

            tabItems = new List<TabItem>();
            tabs.DataContext = tabItems;
            foreach (JALBERIO.Setup.DynamiteBA.UserInterface.TabData t in customizations.UIData.Tabs)
            {
                Grid headerGrid = new Grid();

                headerGrid.ColumnDefinitions.Add(new ColumnDefinition()
                {
                    Width = new GridLength(100)
                });
                headerGrid.ColumnDefinitions.Add(new ColumnDefinition()
                {
                    Width = new GridLength(40)
                });

                TabItem tab = new TabItem();

                TextBlock tabKeyText = new TextBlock()
                {
                    Text = t.Name
                };

                // The warning icon starts hidden; SetTabFlag shows it when a view on this tab
                // fails validation and hides it again at the start of each IsValid.
                Image tabAlert = new Image()
                {
                    Source = new BitmapImage(new Uri("../../Images/warning.png", UriKind.Relative)),
                    HorizontalAlignment = HorizontalAlignment.Right,
                    Margin = new Thickness(0, 0, 0, 10),
                    Visibility = Visibility.Hidden
                };

                Grid.SetColumn(tabKeyText, 0);
                headerGrid.Children.Add(tabKeyText);
                Grid.SetColumn(tabAlert, 1);
                headerGrid.Children.Add(tabAlert);
                tab.Header = headerGrid;



                StackPanel stackPanel = new StackPanel();
                
                foreach (IViewData v in t.Views)
                {
                    // Placeholder only: every branch that sets viewWithValidation replaces it, and
                    // view data of any other type leaves viewWithValidation null, so nothing is
                    // added.
                    UIElement uiElement = new UIElement();
                    IViewWithValidation viewWithValidation = null;
                    // Types are matched exactly, so a subclass of one of these view data types
                    // matches no branch.
                    if (v.GetType().Equals(typeof(SQLConnectionViewData)))
                    {
                        SQLConnectionViewData viewData = (SQLConnectionViewData)v;
                        // When the server cannot be chosen, the upgrade view gets the engine's
                        // server name and the fixed variable names SQLSERVER, SQLUSER and
                        // SQLPASSWORD.
                        if (viewData.CanSelectServer == false)
                        {
                            UpgradeDatabaseConnectionView view = new UpgradeDatabaseConnectionView(log, dbInstanceName, conn, new string[] { "SQLSERVER" }, new string[] { "SQLUSER" }, new string[] { "SQLPASSWORD" }, viewData.SupportedSql, viewData.TcpIpProtocolRequired, viewData.SqlBrowserServiceRequired);
                            uiElement = view;
                            viewWithValidation = view;
                        }
                        else
                        {
                            // Remote set to Yes gives true; ServerOnly gives true only on a server
                            // OS, so ServerOnly on a client OS is false; any other value is false.
                            // Offering remote SQL or SQL Express also needs a server OS.
                            bool isRemoteSql = viewData.Remote == SQLConnectionViewData.RemoteType.Yes || (viewData.Remote == SQLConnectionViewData.RemoteType.ServerOnly && Model.Environment.IsServerOs);
                            bool canInstallRemoteOrSqlExpress = Model.Environment.IsServerOs && viewData.CanInstallRemoteOrSqlExpress;
                            DatabaseConnectionView view = new DatabaseConnectionView(log, Model.SqlInstances, conn, isRemoteSql, viewData.TcpIpProtocolRequired, viewData.SqlBrowserServiceRequired, Model.Environment, viewData.SupportedSql, canInstallRemoteOrSqlExpress);
                            uiElement = view;
                            viewWithValidation = view;
                        }

                    }
                    else if (v.GetType().Equals(typeof(CustomPath)))
                    {
                        InstallPathView view = new InstallPathView(log, Model.InstallDirectory, engine.Bundle.TotalInstalledSize, false, false);
                        uiElement = view;
                        viewWithValidation = view;
                    }
                    else if (v.GetType().Equals(typeof(ThirdPartyCustomPath)))
                    {
                        // Both path views get the bundle's total installed size; the third-party
                        // one differs only in its fourth argument being true.
                        InstallPathView view = new InstallPathView(log, Model.InstallDirectory, engine.Bundle.TotalInstalledSize, true, false);
                        uiElement = view;
                        viewWithValidation = view;
                    }
                    else if (v.GetType().Equals(typeof(CustomSite)))
                    {
                        SiteSelectorView view = new SiteSelectorView(Model.Sites);
                        uiElement = view;
                        viewWithValidation = view;
                    }
                    else if (v.GetType() == typeof(NetworkAdapterData))
                    {
                        NetworkSelectorView view = new NetworkSelectorView(Model.NetworkAdapters, null);
                        uiElement = view;
                        viewWithValidation = view;
                    }
                    else if (v.GetType() == typeof(InstallJavaBasedPackagesData))
                    {
                        InstallJavaBasedPackagesView view = new InstallJavaBasedPackagesView(log);
                        uiElement = view;
                        viewWithValidation = view;
                    }
                    else if (v.GetType().Equals(typeof(AdvancedFeatureData)))
                    {
                        AdvancedFeaturesView view = new AdvancedFeaturesView(LaunchAction.Install, log);
                        uiElement = view;
                        viewWithValidation = view;
                    }

                    // A view and its element are added together, so views and the stack panel stay
                    // in step.
                    if (viewWithValidation != null)
                    {
                        views.Add(viewWithValidation, tab);
                        stackPanel.Children.Add(uiElement);
                    }
                }

                StackPanel tabStackPanel = new StackPanel()
                {
                    Margin = new Thickness(10, 10, 0, 0)
                };
                tabStackPanel.Children.Add(stackPanel);
                tab.Content = tabStackPanel;
                if (stackPanel.Children.Count > 0)
                {
                    tabItems.Add(tab);
                }
            }
        }

        private void Show_Spinner()
        {
            btnInstall.Visibility = Visibility.Hidden;
            btnInstallSpinner.Visibility = Visibility.Visible;
        }
        private void Hide_Spinner()
        {
            btnInstall.Visibility = Visibility.Visible;
            btnInstallSpinner.Visibility = Visibility.Hidden;
        }
        
        private void btnInstall_Click(object sender, RoutedEventArgs e)
        {
            // turn on busy indicator
            Dispatcher.Invoke((Action)delegate { Show_Spinner(); }, DispatcherPriority.Send);
            // OverrideCursor sets the wait cursor for the whole application until it is set back
            // to null below.
            Mouse.OverrideCursor = Cursors.Wait;
            
            // Install is queued at ApplicationIdle and Invoke waits for it, so pending dispatcher
            // work of higher priority, such as redrawing the spinner, runs first. The
            // Send-priority calls around it run at once on this UI thread.
            if (IsValid())
            {
                // takes a while
                Dispatcher.Invoke((Action)strategy.Install, DispatcherPriority.ApplicationIdle);
            }
            
            // turn off busy indicator
            Dispatcher.Invoke((Action)delegate { Hide_Spinner(); }, DispatcherPriority.Send);
            // The spinner and cursor are reset after Install returns and also when validation
            // fails.
            Mouse.OverrideCursor = null;
        }
        /// <summary>
        /// Clears all tab flags, then checks every view with no early exit, so each failing tab
        /// gets its icon. A valid view writes its values to the engine at once, even when another
        /// view fails, so engine variables can be partly updated when this returns false. If any
        /// DatabaseConnectionView is present, the SQL version warning is set on the progress view
        /// whether or not it passed.
        /// </summary>
        public bool IsValid()
        {
            bool isValid = true;
            bool isDBConnectionRequired = false;
            foreach (TabItem tab in tabItems)
            {
                SetTabFlag(tab, Visibility.Hidden);
            }

            foreach (KeyValuePair<IViewWithValidation, TabItem> kvp in views)
            {
                if (kvp.Key.GetType() == typeof(DatabaseConnectionView))
                {
                    isDBConnectionRequired = true;
                    new KeyValuePair<DatabaseConnectionView, TabItem>((DatabaseConnectionView)kvp.Key, kvp.Value);
                }
                if (kvp.Key.IsValid())
                {
                    SetEngineArguments(kvp.Key);
                }
                else
                {
                    SetTabFlag(kvp.Value, Visibility.Visible);
                    isValid = false;
                }
            }
            if (isDBConnectionRequired)
            {
                progressView.SetMessage(Properties.Resources.SqlVersionWarning);
            }
            return isValid;
        }

        public bool HasSqlConnection
        {
            get;
            private set;
        }

        /// <summary>
        /// True when at least one view was created, which is the same as at least one tab being
        /// shown.
        /// </summary>
        public bool ShouldShowTabView()
        {
            return views.Count > 0;
        }

        /// <summary>
        /// Expects the header Grid built in InitializeTabs; only Image children change, so the tab
        /// name stays visible.
        /// </summary>
        public void SetTabFlag(TabItem tab, Visibility visibility)
        {
            foreach (UIElement tabComponent in ((Grid)tab.Header).Children)
            {
                if (tabComponent.GetType().Equals(typeof(Image)))
                {
                    ((Image)tabComponent).Visibility = visibility;
                }
            }
        }
        public void SetValidationMessage(string message)
        {
        }

        /// <summary>
        /// Called by IsValid for each view that passed. It picks a branch by the view's exact type
        /// and writes that view's model into engine variables; a view of any other type writes
        /// nothing.
        /// </summary>
        public void SetEngineArguments(IView view)
        {
            if (view.GetType().Equals(typeof(InstallPathView)))
            {
                string directory = ((InstallPathView)view).Model.FullName;
                // Third-party path views write TPDIR and the others write PDIR.
                if (((InstallPathView)view).IsThirdParty)
                {
                    engine.StringVariables["TPDIR"] = directory;
                }
                else
                {
                    engine.StringVariables["PDIR"] = directory;
                }
            }
            else if (view.GetType().Equals(typeof(DatabaseConnectionView)))
            {
                DatabaseConnectionView databaseconnectionView = (DatabaseConnectionView)view;
                // With SQL instances present or a split install, the chosen server is used and the
                // SqlExpress package is disabled; otherwise SqlExpress is enabled and
                // HAS_NO_SQL_CONNECTION is set to 1.
                if (!databaseconnectionView.NoSqlInstances || databaseconnectionView.IsSplitInstall)
                {
                    engine.DisablePackage("SqlExpress");
                    // Under Windows authentication SQLUSER and SQLPASSWORD are not written and
                    // keep any earlier values.
                    if (!databaseconnectionView.Model.UseWindowsAuth)
                    {
                        engine.StringVariables["SQLUSER"] = databaseconnectionView.Model.Username;
                        engine.StringVariables["SQLPASSWORD"] = databaseconnectionView.Model.Password;
                    }
                    engine.StringVariables["SQLSERVER"] = databaseconnectionView.Model.ServerName;
                }

                else
                {
                    engine.EnablePackage("SqlExpress");
                    engine.NumericVariables["HAS_NO_SQL_CONNECTION"] = 1;
                }

                // Any non-zero value becomes 1, so 2 gives 1 and 0 gives 0; with no model the
                // variable is set to 1.
                if (databaseconnectionView.Model != null)
                {
                    engine.NumericVariables["INSTALLSQLCONFIGHELPER"] = databaseconnectionView.Model.InstanceIsLocalAndDefaultOrNoSQLInstalled != 0 ? 1 : 0;
                }
                else
                {
                    engine.NumericVariables["INSTALLSQLCONFIGHELPER"] = 1;
                }
            }
            else if (view.GetType().Equals(typeof(UpgradeDatabaseConnectionView)))
            {
                UpgradeDatabaseConnectionView upgradeDatabaseConnectionView = (UpgradeDatabaseConnectionView)view;
                // The upgrade path always disables SqlExpress. It writes the server name to every
                // variable name the view lists and, without Windows authentication, the
                // credentials as well.
                engine.DisablePackage("SqlExpress");
                if (!upgradeDatabaseConnectionView.Model.UseWindowsAuth)
                {
                    foreach (string s in upgradeDatabaseConnectionView.UsernameVariables)
                    {
                        engine.StringVariables[s] = upgradeDatabaseConnectionView.Model.Username;
                    }
                    foreach (string s in upgradeDatabaseConnectionView.PasswordVariables)
                    {
                        engine.StringVariables[s] = upgradeDatabaseConnectionView.Model.Password;
                    }
                }

                foreach (string s in upgradeDatabaseConnectionView.DatabaseVariables)
                {
                    engine.StringVariables[s] = upgradeDatabaseConnectionView.Model.ServerName;
                }
                if (upgradeDatabaseConnectionView.Model != null)
                {
                    engine.NumericVariables["INSTALLSQLCONFIGHELPER"] = upgradeDatabaseConnectionView.Model.InstanceIsLocalAndDefaultOrNoSQLInstalled != 0 ? 1 : 0;
                }
                else
                {
                    engine.NumericVariables["INSTALLSQLCONFIGHELPER"] = 1;
                }
            }
            else if (view.GetType().Equals(typeof(SiteSelectorView)))
            {
                engine.StringVariables["SITENAME"] = ((SiteSelectorView)view).Model;
            }
            else if (view.GetType() == typeof(NetworkSelectorView))
            {
                engine.StringVariables["NETADAPTERNAME"] = ((NetworkSelectorView)view).Model.Name;
                engine.StringVariables["MACADDRESS"] = ((NetworkSelectorView)view).Model.MacAddress;
                engine.StringVariables["IPADDRESS"] = ((NetworkSelectorView)view).Model.IpAddress;
                engine.NumericVariables["ISDHCPENABLED"] = ((NetworkSelectorView)view).Model.IsDhcpEnabled;
            }
            else if (view.GetType() == typeof(InstallJavaBasedPackagesView))
            {
                engine.NumericVariables["InstallJavaBasedPackages"] = ((InstallJavaBasedPackagesView)view).Model;
            }
            else if (view.GetType().Equals(typeof(AdvancedFeaturesView)))
            {
                // When DONOTINSTALLNGEREG exists and equals the long value 1, the view's choices
                // are ignored: standalone Linux services are turned off, LINUXPASSWORD is emptied
                // and DONOTINSTALLNGE is forced to 1. Otherwise all three come from the view's
                // model.
                if (engine.NumericVariables.Contains("DONOTINSTALLNGEREG") && engine.NumericVariables["DONOTINSTALLNGEREG"].Equals(1L))
                {
                    engine.NumericVariables["INSTALLSTANDALONELINUXSERVICES"] = 0;
                    engine.StringVariables["LINUXPASSWORD"] = String.Empty;
                    engine.NumericVariables["DONOTINSTALLNGE"] = 1;
                }
                else
                {
                    engine.NumericVariables["INSTALLSTANDALONELINUXSERVICES"] = ((AdvancedFeaturesView)view).Model.InstallFeaturesStandalone;
                    engine.StringVariables["LINUXPASSWORD"] = ((AdvancedFeaturesView)view).Model.Password;
                    engine.NumericVariables["DONOTINSTALLNGE"] = ((AdvancedFeaturesView)view).Model.InstallWindowsOnly;
                }
            }
        }
    }
}
