/*
 * Drives the interactive upgrade on top of ViewStrategyBase. The constructor detects the machine's
 * network adapters, rebuilds the previously chosen adapter from engine variables, and seeds
 * RUNTIMEDIRECTORY and HOSTNAME. Load shows the tab view when it has any views and an init view
 * otherwise, runs the view container, then disposes the engine. Install is called by the tab view
 * after validation and either shows prerequisites or starts the Install action directly.
 */
using JALBERIO.Setup.Stick;
using Microsoft.Win32;
using System;
using System.Collections.Generic;
using System.Linq;
using JALBERIO.Setup.Stick.SQL;
using JALBERIO.Setup.Stick.CommandLine;
using JALBERIO.Setup.Stick.UI;
using System.Windows;
using System.Windows.Controls;
using JALBERIO.Setup.Stick.UI.Views;
using JALBERIO.Setup.Stick.Strategies;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using static JALBERIO.Setup.Stick.CommandLine.GenericBooleanParameter;
using JALBERIO.Setup.DynamiteBA.UserInterface;
using JALBERIO.Setup.DynamiteBA.Properties;
using JALBERIO.Setup.Stick.Network;

namespace JALBERIO.Setup.DynamiteBA.Sequence.Upgrade.Full
{
    public class UpgradeStrategy : ViewStrategyBase
    {
        private Customizations customizations;
        private List<SqlServerInstance> sqlInstances;
        private ISqlServerConnector conn;
        private IEnvironment environment;

        /// <summary>
        /// Filled once from NetworkDetector in the constructor and read by the tab view's network
        /// selector.
        /// </summary>
        public IList<NetworkAdapterModel> NetworkAdapters { get; }

        public NetworkAdapterModel PreviousNetworkAdapter { get; }

        public UpgradeStrategy(IEngine engine, IViewContainer viewContainer, IExceptionView exceptionView, IProgressView progressView,
                               ILog bundleLog, Customizations customizations, List<SqlServerInstance> sqlInstances, ISqlServerConnector conn, IConditionContainer conditionContainer,
                               IEnvironment environment)
            : base(engine, viewContainer, exceptionView, progressView, bundleLog, conditionContainer)
        {
            this.customizations = customizations;
            this.sqlInstances = sqlInstances;
            this.conn = conn;
            this.environment = environment;

            NetworkAdapters = NetworkDetector.DetermineNetworkAdapters(BundleLog);

            // Each field stays unset when the engine lacks the matching variable, so an earlier
            // install without adapter data yields an empty model.
            PreviousNetworkAdapter = new NetworkAdapterModel();

            if (engine.StringVariables.Contains("NETADAPTERNAME"))
            {
                PreviousNetworkAdapter.Name = engine.StringVariables["NETADAPTERNAME"];
            }

            if (engine.StringVariables.Contains("MACADDRESS"))
            {
                PreviousNetworkAdapter.MacAddress = engine.StringVariables["MACADDRESS"];
            }

            if (engine.StringVariables.Contains("IPADDRESS"))
            {
                PreviousNetworkAdapter.IpAddress = engine.StringVariables["IPADDRESS"];
            }

            // An existing non-empty RUNTIMEDIRECTORY is kept; HOSTNAME on the next line is always
            // replaced.
            engine.StringVariables["RUNTIMEDIRECTORY"] = string.IsNullOrEmpty(engine.StringVariables["RUNTIMEDIRECTORY"]) ? this.environment.RuntimeDirectory : engine.StringVariables["RUNTIMEDIRECTORY"];
            engine.StringVariables["HOSTNAME"] = this.environment.HostName;
        }

        public override void Load(string[] args = null)
        {
            // An init view is set before the tab view is constructed.
            ViewContainer.SetView(new InitView(this, BundleLog, customizations));
            
            // The tab view's constructor reads engine variables and builds its tabs, so
            // ShouldShowTabView has its answer immediately after construction.
            var view = new TabView(this, engine, new UpgradeModel(sqlInstances, environment), BundleLog, customizations, conn, ProgressView);
            if (view.ShouldShowTabView())
            {
                ViewContainer.SetView(view);
            }
            else
            {
                ViewContainer.SetView(new InitView(this, BundleLog, customizations));
            }
            ViewContainer.Load();

            // The engine is disposed once ViewContainer.Load returns.
            engine.Dispose();
        }

        public void Install()
        {
            
            var view = new PrerequisiteView(this, customizations.PrerequisiteConditions, customizations.StopServiceManager, Microsoft.Tools.WindowsInstallerXml.Bootstrapper.LaunchAction.Install, PrerequisiteView.UpgradeTitle);
            // Prerequisite checks are shown only when they have something to show; otherwise the
            // install runs immediately.
            if (view.ShouldShowPrerequisites())
            {
                ViewContainer.SetView(view);
            } else
            {
                Execute(Microsoft.Tools.WindowsInstallerXml.Bootstrapper.LaunchAction.Install);
            }
        }
    }
}
