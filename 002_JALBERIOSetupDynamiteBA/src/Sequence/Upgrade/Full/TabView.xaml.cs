/*
 * Builds the upgrade screen as one tab per customization tab. Each SQL connection entry gets a
 * database connection view, and each MARS entry gets one when a specific product is installed.
 * Each view is remembered together with its tab, so IsValid can validate every view, show a
 * warning icon on the tab of any failing one and write the values of passing views into engine
 * variables. The Upgrade button runs that validation and, only when all views pass, asks the
 * UpgradeStrategy to execute an Install. Building the tabs can already change the engine, by
 * disabling the Mars package or setting the Mars variable.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;
using System.Windows.Media.Imaging;
using JALBERIO.Setup.Stick.UI;
using JALBERIO.Setup.Stick.SQL;
using JALBERIO.Setup.Stick;
using JALBERIO.Setup.Stick.UI.Views;
using JALBERIO.Setup.Stick.WiX;
using JALBERIO.Setup.Stick.UI.Models;
using JALBERIO.Setup.DynamiteBA.UserInterface;

namespace JALBERIO.Setup.DynamiteBA.Sequence.Upgrade.Full
{
    /// <summary>
    /// Interaction logic for TabView.xaml
    /// </summary>
    public partial class TabView : UserControl, IView
    {
        private UpgradeStrategy strategy;
        private Customizations customizations;
        /// <summary>
        /// Maps each validating view to the tab that holds it, so a failed view flags exactly its
        /// own tab.
        /// </summary>
        private Dictionary<IViewWithValidation, TabItem> views;
        private IEngine engine;
        private ILog log;
        private ISqlServerConnector conn;
        private List<TabItem> tabItems;
        
        /// <summary>
        /// These stay null when the engine lacks DbServerName or SctDbServerName. They are read
        /// before InitializeTabs because the connection views receive them.
        /// </summary>
        private string dbInstanceName = null;
        private string sctDbInstanceName = null;

        public bool HasSqlConnection { get; private set; }

        public TabView(UpgradeStrategy strategy, IEngine engine, ILog log, Customizations customizations, ISqlServerConnector conn)
        {
            InitializeComponent();
            this.strategy = strategy;
            this.engine = engine;
            this.log = log;
            this.customizations = customizations;
            this.conn = conn;
            if (engine.StringVariables.Contains("DbServerName"))
            {
                dbInstanceName = engine.StringVariables["DbServerName"];
            }
            if (engine.StringVariables.Contains("SctDbServerName"))
            {
                sctDbInstanceName = engine.StringVariables["SctDbServerName"];
            }

            views = new Dictionary<IViewWithValidation,TabItem>();
            
            InitializeTabs();

            if (customizations.ProductLogoFile != null)
            {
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
                Grid tabHeader = new Grid();
                // The header grid has 90 pixels for the tab name and 40 for the warning icon that
                // SetTabFlag toggles. The icon starts hidden.
                tabHeader.ColumnDefinitions.Add(new ColumnDefinition { Width = new GridLength(90) });
                tabHeader.ColumnDefinitions.Add(new ColumnDefinition { Width = new GridLength(40) });

                TabItem ti = new TabItem();

                TextBlock tabText = new TextBlock { Text = tab.Name };

                Image img = new Image();
                img.Source = new BitmapImage(new Uri("../../Images/warning.png", UriKind.Relative));
                img.HorizontalAlignment = System.Windows.HorizontalAlignment.Right;
                img.Margin = new Thickness(0, 0, 0, 10);
                img.Visibility = Visibility.Hidden;

                Grid.SetColumn(tabText, 0);
                tabHeader.Children.Add(tabText);

                Grid.SetColumn(img, 1);
                tabHeader.Children.Add(img);

                ti.Header = tabHeader;

                StackPanel viewList = new StackPanel();
                foreach (var uiElement in tab.Views)
                {
                    // This placeholder is added to the tab only when a view was created, which
                    // never happens for unrecognised view-data types.
                    UIElement el = new UIElement();
                    IViewWithValidation view = null;
                    if (uiElement.GetType().Equals(typeof(SQLConnectionViewData)))
                    {
                        SQLConnectionViewData sqlViewData = (SQLConnectionViewData)uiElement;
                        // The main database view starts from the DbServerName value. Once valid,
                        // it writes SQLSERVER, SQLUSER and SQLPASSWORD through SetEngineArguments.
                        var viewData = new UpgradeDatabaseConnectionView(log, dbInstanceName, conn, new string[] { "SQLSERVER" }, new string[] { "SQLUSER" }, new string[] { "SQLPASSWORD" }, sqlViewData.SupportedSql, sqlViewData.TcpIpProtocolRequired, sqlViewData.SqlBrowserServiceRequired);

                        el = viewData;
                        view = viewData;
                    }
                    else if (uiElement.GetType().Equals(typeof(MarsConnectionViewData)))
                    {
                        MarsConnectionViewData marsViewData = (MarsConnectionViewData)uiElement;

                        // When the checked product is not installed, the Mars package is disabled
                        // and no view is added, so a tab holding only this entry is dropped.
                        if (MsiInstalledProducts.IsProductNameInstalled("Dranotra Controls - Garvevex Advanced Reporting Server"))
                        {
                            // This view always requires TCP/IP, never requires the browser
                            // service, and writes SCTSQLSERVER, SCTSQLUSER and SCTSQLPASSWORD.
                            var viewData = new UpgradeDatabaseConnectionView(log, sctDbInstanceName, conn, new string[] { "SCTSQLSERVER" }, new string[] { "SCTSQLUSER" }, new string[] { "SCTSQLPASSWORD" }, marsViewData.SupportedSql, true, false);

                            el = viewData;
                            view = viewData;
                            engine.NumericVariables["Mars"] = 1;
                        }
                        else
                        {
                            engine.DisablePackage("Mars");
                        }
                    }
                    if (view != null)
                    {
                        views.Add(view, ti);
                        viewList.Children.Add(el);
                    }
                }
                StackPanel sp = new StackPanel();
                sp.Margin = new Thickness(10, 10, 0, 0);
                sp.Children.Add(viewList);

                ti.Content = sp;
                
                // Tabs with no views are left out, for example a tab holding only a MARS entry
                // when the product is absent.
                if(viewList.Children.Count > 0) 
                    tabItems.Add(ti);
            }
        }

        private void btnUpgrade_Click(object sender, RoutedEventArgs e)
        {
            // The wait cursor covers validation and the call to Execute, and is cleared
            // afterwards.
            Mouse.OverrideCursor = Cursors.Wait;
            if (IsValid())
            {
                strategy.Execute(Microsoft.Tools.WindowsInstallerXml.Bootstrapper.LaunchAction.Install);
            }
            Mouse.OverrideCursor = null;
        }

        public bool IsValid()
        {
            bool areAllValid = true;
            // All flags are cleared first, so an icon from an earlier failed attempt disappears
            // once that tab passes.
            foreach (var kvp in tabItems)
            {
                SetTabFlag(kvp, Visibility.Hidden);
            }

            // Every view is checked with no early exit, so all failing tabs are flagged at once.
            // Values of passing views are written even when another view fails: with tab A valid
            // and tab B invalid, A's variables are written, B is flagged and the result is false.
            foreach (var kvp in views)
            {
                if (kvp.Key.IsValid())
                {
                    SetEngineArguments(kvp.Key);
                }
                else
                {
                    SetTabFlag(kvp.Value, Visibility.Visible);
                    areAllValid = false;
                }
            }
            return areAllValid;
        }

        public bool ShouldShowTabView()
        {
            // This is false when no view was created, for example when every tab is empty or holds
            // only MARS entries without the product.
            return views.Count > 0;
        }

        public void SetTabFlag(TabItem tab, Visibility visibility)
        {
            // The header must be the Grid built in InitializeTabs, otherwise the cast throws.
            // Every Image child of that grid is toggled.
            foreach (UIElement elem in (((Grid)tab.Header).Children))
            {
                if (elem.GetType().Equals(typeof(Image)))
                {
                    ((Image)elem).Visibility = visibility;
                }
            }
        }

        public void SetValidationMessage(string message)
        {
        }
        
        public void SetEngineArguments(IView view)
        {
            // Matching is by exact type, so only connection views write variables, and any passing
            // connection view disables SqlExpress.
            if (view.GetType().Equals(typeof(UpgradeDatabaseConnectionView)))
            {
                engine.DisablePackage("SqlExpress");
                UpgradeDatabaseConnectionView databaseConnection = (UpgradeDatabaseConnectionView)view;
                // With Windows authentication no user or password is written, and those variables
                // keep their previous values. The server name is written either way, so a passing
                // SQL view with Windows auth sets only SQLSERVER.
                if(!databaseConnection.Model.UseWindowsAuth)
                {
                    foreach (string user in databaseConnection.UsernameVariables)
                    {
                        engine.StringVariables[user] = databaseConnection.Model.Username;
                    }
                    foreach (string pwd in databaseConnection.PasswordVariables)
                    {
                        engine.StringVariables[pwd] = databaseConnection.Model.Password;
                    }
                }
                foreach (string serverName in databaseConnection.DatabaseVariables)
                {
                    engine.StringVariables[serverName] = databaseConnection.Model.ServerName;
                }                
            }
        }
    }
}
