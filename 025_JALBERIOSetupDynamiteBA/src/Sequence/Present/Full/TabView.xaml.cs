/*
 * Code-behind for the uninstall options screen. The constructor turns the configured UI tabs into
 * tab items that hold only the views used during uninstall, and records which tab each validating
 * view sits on. When the uninstall button is pressed, IsValid checks every view. It writes the
 * values of valid views into engine variables and marks the tab of each invalid view with a
 * warning icon; only when all views are valid does the click call PresentStrategy.Uninstall.
 * ShouldShowTabView lets the strategy skip this screen when no such view was created.
 */
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media.Imaging;
using JALBERIO.Setup.DynamiteBA.Properties;
using JALBERIO.Setup.DynamiteBA.UserInterface;
using JALBERIO.Setup.Stick;
using JALBERIO.Setup.Stick.SQL;
using JALBERIO.Setup.Stick.UI;
using JALBERIO.Setup.Stick.UI.Views;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;

namespace JALBERIO.Setup.DynamiteBA.Sequence.Present.Full
{
    public partial class TabView : UserControl, IViewWithModel<PresentModel>, IViewWithValidation
    {
        #region fields
        private PresentStrategy strategy;
        private Customizations customizations;
        /// <summary>
        /// Maps each validating child view to the tab that holds it, so a failed check can show
        /// that tab's warning icon. InitializeTabs fills it once.
        /// </summary>
        private Dictionary<IViewWithValidation , TabItem> views;
        private IEngine engine;
        private ILog log;
        private ISqlServerConnector conn;
        /// <summary>
        /// Lists only the tabs that received at least one child view; IsValid clears the flags on
        /// these tabs.
        /// </summary>
        private List<TabItem> tabItems;
        #endregion

        #region properties
        public PresentModel Model
        {
            get;
            private set;
        }
        #endregion

        #region constructor
        public TabView(ILog log, 
                            PresentStrategy strategy,
                            IEngine engine,
                            PresentModel Model,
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

            views = new Dictionary<IViewWithValidation, TabItem>();
            // The tabs must be built before ShouldShowTabView is called, because that method only
            // counts the views gathered here.
            InitializeTabs();

            if (customizations.ProductLogoFile != null)
            {
                logo.Source = new BitmapImage(new System.Uri(customizations.ProductLogoFile, System.UriKind.Absolute));
            }
            else
            {
                log.LogMessage("no product logo found");
            }
        }
        #endregion constructor

        #region methods

        private void InitializeTabs()
        {
            tabItems = new List<TabItem>();
            tabs.DataContext = tabItems;
            foreach(var tabData in customizations.UIData.Tabs)
            {
                var headerGrid = new Grid();
                // Each header is a two-column grid, with the tab name in a 100-unit column and the
                // warning icon in a 40-unit column.
                headerGrid.ColumnDefinitions.Add(new ColumnDefinition { Width = new GridLength(100)});
                headerGrid.ColumnDefinitions.Add(new ColumnDefinition { Width = new GridLength(40)});

                var tab = new TabItem();
                
                var tabHeader = new TextBlock { Text = tabData.Name };

                // The icon starts hidden; only SetTabFlag makes it visible, when a view on this
                // tab fails validation.
                var warningIcon = new Image
                {
                    Source = new BitmapImage(new System.Uri("../../Images/warning.png", System.UriKind.Relative)),
                    HorizontalAlignment = System.Windows.HorizontalAlignment.Right,
                    Margin = new Thickness(0, 0, 0, 10),
                    Visibility = Visibility.Hidden
                };

                headerGrid.Children.Add(tabHeader);
                Grid.SetColumn(tabHeader, 0);
                headerGrid.Children.Add(warningIcon);
                Grid.SetColumn(warningIcon, 1 );

                tab.Header = headerGrid;

                var stackPanel = new StackPanel();
                
                foreach(var viewData in tabData.Views)
                {
                    UIElement uielement = new UIElement();
                    IViewWithValidation ViewWithValidation = null;

                    if (viewData.GetType().Equals(typeof(SQLConnectionViewData)))
                    {
                        // A SQL connection view is shown only when its data is marked for
                        // uninstall; otherwise nothing is added for it.
                        if(((SQLConnectionViewData)viewData).Uninstall)
                        {
                            var SqlComponent = new UninstallDatabaseConnectionView(log, Model.SqlInstance, conn, customizations.DatabaseInfos);
                            uielement = SqlComponent;
                            ViewWithValidation = SqlComponent;
                        }
                        
                    }
                    else if (viewData.GetType().Equals(typeof(AdvancedFeatureData)))
                    {
                        var advancedFeaturesView = new AdvancedFeaturesView(LaunchAction.Uninstall, log);
                        uielement = advancedFeaturesView;
                        ViewWithValidation = advancedFeaturesView;
                    }

                    // View data of any other type leaves ViewWithValidation null and is skipped,
                    // so it never reaches the view map or the panel.
                    if(ViewWithValidation != null)
                    {
                        views.Add(ViewWithValidation, tab);
                        stackPanel.Children.Add(uielement);
                    }
                }

                var tabcontent = new StackPanel { Margin = new Thickness(10, 10, 0, 0) };
                tabcontent.Children.Add(stackPanel);

                tab.Content = tabcontent;
                
                // A tab with no child views is dropped; for example, a tab holding only a SQL view
                // not marked for uninstall produces no tab item.
                if (stackPanel.Children.Count > 0)
                {
                    tabItems.Add(tab);
                }
            }
        }
            
        private void btnUninstall_Click(object sender, RoutedEventArgs e)
        {
            // The wait cursor stays on through validation, the writing of engine variables and the
            // call into the strategy, and is cleared afterwards.
            Mouse.OverrideCursor = Cursors.Wait;
            if (IsValid())
            {
                strategy.Uninstall();
            }
            Mouse.OverrideCursor = null;
        }

        public bool IsValid()
        {
            var condition = true;
            // All warning icons are hidden first, so flags left by an earlier failed attempt do
            // not remain.
            foreach (var tab in tabItems)
            {
                SetTabFlag(tab, Visibility.Hidden);
            }
            // Every view is checked without stopping at the first failure, so all invalid tabs are
            // flagged at once. Valid views still write their engine variables even when another
            // view fails.
            foreach (var viewTupple in views)
            {
                if (viewTupple.Key.IsValid())
                {
                    SetEngineArguments(viewTupple.Key);
                }
                else
                {
                    SetTabFlag(viewTupple.Value, Visibility.Visible);
                    condition = false;
                }
            }
            return condition;
        }

        public bool ShouldShowTabView()
        {
            return views.Count > 0;
        }

        public void SetTabFlag(TabItem tab, Visibility visibility)
        {
            // The header is expected to be the Grid built in InitializeTabs; every Image child,
            // which is the warning icon, gets the new visibility.
            foreach (var element in ((Grid)tab.Header).Children)
            {
                if (element.GetType().Equals(typeof(Image)))
                {
                   ((Image)element).Visibility = visibility;
                }
            }
        }

        public void SetValidationMessage(string message)
        {
            // This screen reports problems through the tab flags, and this member throws when
            // called.
            throw new System.NotSupportedException();
        }

        public void SetEngineArguments(IView view)
        {
            if (view.GetType().Equals(typeof(UninstallDatabaseConnectionView)))
            {
               var DatabaseConnection = (UninstallDatabaseConnectionView)view;
                Model.RemoveDb = DatabaseConnection.RemoveDb;
                if (DatabaseConnection.RemoveDb)
                {
                    // bool.ToString returns "True" or "False", so REMOVEDB holds exactly one of
                    // those strings.
                    engine.StringVariables["REMOVEDB"] = true.ToString();
                    engine.StringVariables["SQLSERVER"] = DatabaseConnection.Model.ServerName;
                    // The user name and password are written only for SQL authentication; with
                    // Windows authentication, any values already in these variables are left as
                    // they are.
                    if (DatabaseConnection.Model.UseWindowsAuth == false)
                    {
                        engine.StringVariables["SQLUSER"] = DatabaseConnection.Model.Username;
                        engine.StringVariables["SQLPASSWORD"] = DatabaseConnection.Model.Password;
                    }
                }
                else
                {
                    // Keeping the database sets KEEPGRAPHDATA and sets REMOVEDB to false.
                    engine.StringVariables["REMOVEDB"] = false.ToString();
                    engine.StringVariables["KEEPGRAPHDATA"] = "yes";
                }
            }
            else if(view.GetType().Equals(typeof(AdvancedFeaturesView)))
            {
                // When DONOTINSTALLNGEREG exists and equals 1, the user's choices are ignored:
                // standalone Linux services are turned off, the Linux password is emptied and
                // DONOTINSTALLNGE is set to 1.
                if (engine.NumericVariables.Contains("DONOTINSTALLNGEREG"))
                {
                    if (engine.NumericVariables["DONOTINSTALLNGEREG"].Equals(1))
                    {
                        engine.NumericVariables["INSTALLSTANDALONELINUXSERVICES"] = 0;
                        engine.StringVariables["LINUXPASSWORD"] = string.Empty;
                        engine.NumericVariables["DONOTINSTALLNGE"] = 1;
                        return;
                    }
                }

                // Otherwise the model decides, and any non-zero value is stored as 1; for example,
                // an InstallFeaturesStandalone value of 2 writes 1.
                engine.NumericVariables["INSTALLSTANDALONELINUXSERVICES"] = ((AdvancedFeaturesView)view).Model.InstallFeaturesStandalone != 0 ? 1 : 0;
                engine.StringVariables["LINUXPASSWORD"] = ((AdvancedFeaturesView)view).Model.Password;
                engine.NumericVariables["DONOTINSTALLNGE"] = ((AdvancedFeaturesView)view).Model.InstallWindowsOnly != 0 ? 1 : 0;
            }
        }
        #endregion methods

    }
}
