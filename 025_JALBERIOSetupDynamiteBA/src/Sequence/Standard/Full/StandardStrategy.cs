using JALBERIO.Setup.DynamiteBA.UserInterface;
using JALBERIO.Setup.Stick;
using JALBERIO.Setup.Stick.IIS;
using JALBERIO.Setup.Stick.Network;
using JALBERIO.Setup.Stick.SQL;
using JALBERIO.Setup.Stick.Strategies;
using JALBERIO.Setup.Stick.UI;
using JALBERIO.Setup.Stick.UI.Views;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;

namespace JALBERIO.Setup.DynamiteBA.Sequence.Standard.Full
{
    /// <summary>
    /// A strategy to run to support the full bas UX
    /// </summary>
    public class StandardStrategy : ViewStrategyBase
    {
        private Customizations customizations;
        private ISqlServerConnector conn;
        private List<SqlServerInstance> sqlInstances;
        private ISiteDetector sites;
        private IEnvironment environment;



        /// <summary>
        /// Gets the main tab view.
        /// </summary>
        /// <value>The main tab view.</value>
        public TabView TabView { get; private set; }



        /// <summary>
        /// Initializes a new instance of the <see cref="StandardStrategy"/> class. 
        /// </summary>
        /// <param name="engine">The engine wrapper.</param>
        /// <param name="viewContainer">Container for the view.</param>
        /// <param name="exceptionView">View shown when an exception occurs.</param>
        /// <param name="progressView">View shown when progress needs to be displayed.</param>
        /// <param name="bundleLog">The bundle log.</param>
        /// <param name="customizations">Object containing customizations.</param>
        /// <param name="sqlInstances">List of SQL server instance.</param>
        /// <param name="conn">The SQL connection manager.</param>
        /// <param name="sites">The detector for the sites.</param>
        /// <param name="environment">The installation environment.</param>
        public StandardStrategy(IEngine engine, IViewContainer viewContainer, IExceptionView exceptionView, IProgressView progressView, ILog bundleLog, Customizations customizations, List<SqlServerInstance> sqlInstances, ISqlServerConnector conn, ISiteDetector sites, IEnvironment environment, IConditionContainer conditionContainer)
          : base(engine, viewContainer, exceptionView, progressView, bundleLog, conditionContainer)
        {
            this.customizations = customizations;
            this.sqlInstances = sqlInstances;
            this.conn = conn;
            this.sites = sites;
            this.environment = environment;

            // Runtime directory
            engine.StringVariables["RUNTIMEDIRECTORY"] = string.IsNullOrEmpty(engine.StringVariables["RUNTIMEDIRECTORY"]) ? this.environment.RuntimeDirectory : engine.StringVariables["RUNTIMEDIRECTORY"];
            // Hostname
            engine.StringVariables["HOSTNAME"] = this.environment.HostName;
        }



        /// <summary>
        /// Loads the initial view.
        /// </summary>
        /// <param name="args">The arguments to the executable.</param>
        public override void Load(string[] args = null)
        {
            // TabView must be built before ShouldShowTabView is called, and it is also used later
            // by LoadCustom and Install.
            this.InitializeCustomView();

            var hasTabs = this.TabView.ShouldShowTabView();

            this.ViewContainer.SetView(new InitView(this, this.BundleLog, this.customizations, hasTabs));
            this.ViewContainer.Load();

            ((IDisposable)engine).Dispose();
        }



        private void InitializeCustomView()
        {
            // Sites and network adapters are detected once, here, and the model keeps them for the
            // life of the tab view.
            var model = new StandardModel(this.sqlInstances,
              this.engine.DefaultInstallLocation,
              this.environment,
              this.sites.DetermineSites(),
              NetworkDetector.DetermineNetworkAdapters(this.BundleLog));
            this.TabView = new TabView(this, this.engine, model, this.BundleLog, this.customizations, this.conn, this.ProgressView);
        }



        /// <summary>
        /// Loads the custom view.
        /// </summary>
        [SuppressMessage("Microsoft.Performance", "CA1822:MarkMembersAsStatic", Justification = "Called by the view.")]
        public void LoadCustom()
        {
            this.ViewContainer.SetView(this.TabView);
        }



        /// <summary>
        /// Verifies if perpequisites pass.
        /// </summary>
        public void Install()
        {
            // When the default settings are invalid, the tab view is shown so the user can correct
            // them, and nothing is executed.
            if (!this.TabView.IsValid())
            {
                this.ViewContainer.SetView(this.TabView);
                return;
            }

            // Install goes through the prerequisite view only when it has something to show;
            // otherwise execution starts directly.
            var prereq = new PrerequisiteView(this,
              customizations.PrerequisiteConditions,
              customizations.StopServiceManager,
              Microsoft.Tools.WindowsInstallerXml.Bootstrapper.LaunchAction.Install,
              PrerequisiteView.InstallTitle);
            if (prereq.ShouldShowPrerequisites())
            {
                this.ViewContainer.SetView(prereq);
            }
            else
            {
                Execute(LaunchAction.Install);
            }
        }



        /// <summary>
        /// Executes the layout action.
        /// </summary>
        [SuppressMessage("Microsoft.Performance", "CA1822:MarkMembersAsStatic", Justification = "Called in host views.")]
        public void Layout()
        {
            this.Execute(LaunchAction.Layout);
        }
    }
}
