/*
 * Drives the standard full-UI install. At construction it reads the DbServerName and SQLSERVER
 * engine variables when they are present. Load builds a StandardModel from the SQL instances, the
 * default install location, the environment and the detected sites, wraps it in a TabView, and
 * shows an InitView that is told whether any configurable tabs exist. LoadCustom and Install
 * switch to that TabView, so they depend on Load having run first. Install starts the engine only
 * when the TabView validates, and Layout starts a layout run.
 */
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using System;
using System.Collections.Generic;

using JALBERIO.Setup.Stick;
using JALBERIO.Setup.Stick.Strategies;
using JALBERIO.Setup.Stick.SQL;
using JALBERIO.Setup.Stick.UI;
using JALBERIO.Setup.Stick.IIS;

namespace JALBERIO.Setup.DynamiteBA.Sequence.Standard.Full
{
    public class StandardStrategy : ViewStrategyBase
    {
        /// <summary>
        /// Created by Load through initializeCustomView and null until then, so LoadCustom and
        /// Install must not be called earlier.
        /// </summary>
        public TabView TabView { get; private set; }
        private Customizations customizations;
        private ISqlServerConnector conn;
        private List<SqlServerInstance> sqlInstances;
        private ISiteDetector sites;
        private IEnvironment environment;
        private string dbInstanceName = string.Empty;
        private string sqlServer = string.Empty;

        public StandardStrategy(
            IEngine engine,
            IViewContainer viewContainer,
            IExceptionView exceptionView,
            IProgressView progressView,
            ILog bundleLog,
            Customizations customizations,
            List<SqlServerInstance> sqlInstances,
            ISqlServerConnector conn,
            ISiteDetector sites,
            IEnvironment environment,
            IConditionContainer conditionContainer)
            : base(engine, viewContainer, exceptionView, progressView, bundleLog, conditionContainer)
        {
            this.customizations = customizations;
            this.sqlInstances = sqlInstances;
            this.conn = conn;
            this.sites = sites;
            this.environment = environment;

            if (engine.StringVariables.Contains("DbServerName"))
            {
                dbInstanceName = engine.StringVariables["DbServerName"];
            }
            if (engine.StringVariables.Contains("SQLSERVER"))
            {
                this.sqlServer = engine.StringVariables["SQLSERVER"];
            }
        }

        public override void Load(string[] args = null)
        {
            initializeCustomView();
            // True only when the TabView built at least one recognized view; the value is passed
            // to InitView as its showTabs argument.
            var showTabs = TabView.ShouldShowTabView();
            base.ViewContainer.SetView(new InitView(this, BundleLog, this.customizations, showTabs));
            base.ViewContainer.Load();
            // The engine is disposed only after the view container's Load call returns.
            engine.Dispose();
        }

        private void initializeCustomView()
        {
            // Site detection runs here, each time the custom view is built.
            StandardModel model = new StandardModel(this.sqlInstances, engine.DefaultInstallLocation, environment, sites.DetermineSites());
            TabView = new TabView(this, this.engine, model, this.BundleLog, this.customizations, conn);
        }

        public void LoadCustom()
        {
            base.ViewContainer.SetView(TabView);
        }

        public void Install()
        {
            // IsValid also writes each valid view's settings into engine variables, so those
            // variables are set from the views before Execute is called.
            if (TabView.IsValid())
            {
                base.Execute(LaunchAction.Install);
            }
            else
            {
                // On failure the tab view is shown again, with the warning flags that IsValid set
                // on the failing tabs.
                base.ViewContainer.SetView(TabView);
            }
        }

        public void Layout()
        {
            Execute(LaunchAction.Layout);
        }
    }
}
