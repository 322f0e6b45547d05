/*
 * Drives the full-UI flow for a bundle that is already installed. The constructor fills engine
 * variables, and Load shows InitView. InitView's button calls BeginUninstallSequence, which shows
 * a TabView when that view has any validating views and otherwise goes straight to Uninstall.
 * Uninstall is also called from TabView after validation; it shows a PrerequisiteView when
 * prerequisites must be shown and otherwise executes the uninstall launch action.
 */
using System.Linq;
using JALBERIO.Setup.DynamiteBA.Properties;
using JALBERIO.Setup.DynamiteBA.UserInterface;
using JALBERIO.Setup.Stick;
using JALBERIO.Setup.Stick.Models;
using JALBERIO.Setup.Stick.SQL;
using JALBERIO.Setup.Stick.Strategies;
using JALBERIO.Setup.Stick.UI;
using JALBERIO.Setup.Stick.UI.Views;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;

namespace JALBERIO.Setup.DynamiteBA.Sequence.Present.Full
{
    public class PresentStrategy : ViewStrategyBase
    {
        private Customizations customizations;
        private ISqlServerConnector conn;
        /// <summary>
        /// Defaults to localhost and is replaced by the DbServerName engine variable when that
        /// variable exists; this value seeds the PresentModel given to TabView.
        /// </summary>
        private string dbInstanceName = "localhost";
        private IEnvironment environment;

        public PresentStrategy(   IEngine engine, 
                                        IViewContainer viewContainer, 
                                        IExceptionView exceptionView, 
                                        IProgressView progressView, 
                                        ILog bundleLog, 
                                        Customizations customizations,
                                        ISqlServerConnector conn,
                                        IEnvironment environment,
                                        IConditionContainer conditionContainer) 
                                        : base(engine, viewContainer, exceptionView,progressView,bundleLog, conditionContainer)
        {
            this.customizations = customizations;
            this.conn = conn;
            this.environment = environment;


            if (engine.StringVariables.Contains("DbServerName"))
            {
                dbInstanceName = engine.StringVariables["DbServerName"];
            }

            // A non-empty RUNTIMEDIRECTORY is kept, and only a null or empty value is replaced
            // with the environment's runtime directory. HOSTNAME, by contrast, is always
            // overwritten.
            engine.StringVariables["RUNTIMEDIRECTORY"] = string.IsNullOrEmpty(engine.StringVariables["RUNTIMEDIRECTORY"])
                                                        ? this.environment.RuntimeDirectory
                                                        : engine.StringVariables["RUNTIMEDIRECTORY"];
            engine.StringVariables["HOSTNAME"] = this.environment.HostName;
        }

        #region methods
        public override void Load(string[] args = null)
        {
            #region Progress view init
            ProgressView.CanCancel = false;
            ViewContainer.SetView(new InitView(this, BundleLog, customizations ));
            ViewContainer.Load();
            // The engine is disposed after the view container has been loaded.
            engine.Dispose();
            #endregion Progress view init
        }

        public void BeginUninstallSequence()
        {
            // Each call builds a new TabView, and with it a new PresentModel.
            var tabView = new TabView(BundleLog, this, engine, new PresentModel(dbInstanceName), customizations, conn);
            if (tabView.ShouldShowTabView())
            {
                ViewContainer.SetView(tabView);
            }
            else
            {
                Uninstall();
            }
        }

        public void Uninstall()
        {
            // The prerequisite view is set up for LaunchAction.Uninstall with the uninstall title,
            // using the prerequisite conditions and service stop manager from the customizations.
            var prerequisiteView = new PrerequisiteView(this, customizations.PrerequisiteConditions, customizations.StopServiceManager, LaunchAction.Uninstall, PrerequisiteView.UninstallTitle);
            if (prerequisiteView.ShouldShowPrerequisites())
            {
                ViewContainer.SetView(prerequisiteView);
            }
            else
            {
                Execute(LaunchAction.Uninstall);
            }
        }

        #endregion methods
    }
}
