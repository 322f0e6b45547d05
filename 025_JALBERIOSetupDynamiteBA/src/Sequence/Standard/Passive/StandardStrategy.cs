/*
 * Runs the bundle without the interactive screens, choosing its work from the launch action passed
 * in. For Install, Load builds a command-line parameter set whose names depend on the view types
 * listed in the customizations' UI tabs. It maps the arguments into engine variables and only then
 * shows PassiveViewInit. Layout shows that view directly, while Uninstall and any other action
 * only log a message. Separately, the Complete handler registered in the constructor restarts the
 * machine when the engine reports a required restart and ALLOWREBOOT turned the reboot flag on.
 */
namespace JALBERIO.Setup.DynamiteBA.Sequence.Standard.Passive
{
    using JALBERIO.Setup.DynamiteBA.Properties;
    using JALBERIO.Setup.DynamiteBA.UserInterface;
    using JALBERIO.Setup.Stick;
    using JALBERIO.Setup.Stick.CommandLine;
    using JALBERIO.Setup.Stick.IIS;
    using JALBERIO.Setup.Stick.SQL;
    using JALBERIO.Setup.Stick.Strategies;
    using JALBERIO.Setup.Stick.UI;
    using JALBERIO.Setup.Stick.UI.Views;
    using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
    using System;
    using System.Collections.Generic;
    using System.Diagnostics;
    using System.Linq;

    /// <summary>
    /// A strategy for running in passive mode.
    /// </summary>
    public class StandardStrategy : ViewStrategyBase
    {
        private Customizations customizations;
        private IEnvironment environment;
        /// <summary>
        /// False by default; it can only change through the ALLOWREBOOT callback during the Install
        /// mapping, and Status_Complete reads it.
        /// </summary>
        private bool allowReboot;
        /// <summary>
        /// Chooses the branch taken in Load.
        /// </summary>
        private LaunchAction commandAction;



        /// <summary>
        /// Initializes a new instance of the <see cref="StandardStrategy"/> class. 
        /// </summary>
        /// <param name="engine">The engine wrapper.</param>
        /// <param name="viewContainer">Container for the view.</param>
        /// <param name="passiveProgressView">View shown when progress is to be shown.</param>
        /// <param name="passiveExceptionView">View shown when an exception occurrs.</param>
        /// <param name="bundleLog">The bundle log.</param>
        /// <param name="customizations">Object containing customizations to this basic auto.</param>
        /// <param name="sqlInstances">List of SQL server instance</param>
        /// <param name="conn">The SQL connection manager.</param>
        /// <param name="sites">The detector for the sites.</param>
        /// <param name="environment">The installation environment.</param>
        public StandardStrategy(IEngine engine, IViewContainer viewContainer, IProgressView passiveProgressView, IExceptionView passiveExceptionView, ILog bundleLog, Customizations customizations, List<SqlServerInstance> sqlInstances, ISqlServerConnector conn, ISiteDetector sites, IEnvironment environment, IConditionContainer conditionContainer, LaunchAction commandAction)
          : base(engine, viewContainer, passiveExceptionView, passiveProgressView, bundleLog, conditionContainer)
        {
            this.customizations = customizations;
            this.environment = environment;
            this.commandAction = commandAction;

            // Runtime directory
            engine.StringVariables["RUNTIMEDIRECTORY"] = string.IsNullOrEmpty(engine.StringVariables["RUNTIMEDIRECTORY"]) ? this.environment.RuntimeDirectory : engine.StringVariables["RUNTIMEDIRECTORY"];
            // Hostname
            engine.StringVariables["HOSTNAME"] = this.environment.HostName;

            // The handler is attached for every action, but a reboot can only happen after an
            // Install run, where allowReboot can be set.
            this.engine.Status.Complete += Status_Complete;
        }



        void Status_Complete(object sender, CompleteEventArgs e)
        {
            // Both conditions must hold: for example, a run with ALLOWREBOOT enabled whose result
            // needs a restart reboots, while the same run without ALLOWREBOOT leaves the restart
            // to the user.
            if (e.RestartRequired != RestartRequireState.None && allowReboot)
            {
                // "-r -t 0" restarts with a zero-second delay; with UseShellExecute false and
                // CreateNoWindow set, no console window is shown.
                Process.Start(new ProcessStartInfo("shutdown.exe", "-r -t 0") { CreateNoWindow = true, UseShellExecute = false });
            }
        }



        /// <summary>
        /// Passed as the callback of the ALLOWREBOOT parameter, so it runs when that parameter is
        /// mapped.
        /// </summary>
        private void SetAllowReboot(bool value)
        {
            this.allowReboot = value;
        }



        /// <summary>
        /// Loads the view or executes passive.
        /// </summary>
        /// <param name="args">The arguments to the executable.</param>
        public override void Load(string[] args = null)
        {
            // Only Install reads parameters from the command line; the other actions ignore args.
            if (this.commandAction == LaunchAction.Install)
            {
                var parameterConfig = new ParameterCollection(engine);
                parameterConfig.Add(new GenericBooleanParameter("ALLOWREBOOT", SetAllowReboot));

                foreach (var tabData in this.customizations.UIData.Tabs)
                {
                    foreach (var uiView in tabData.Views)
                    {
                        // The exact type comparison means a subclass of any of these view data
                        // types matches no branch and adds no parameters.
                        if (uiView.GetType() == typeof(SQLConnectionViewData))
                        {
                            var sqlViewData = (SQLConnectionViewData)uiView;

                            parameterConfig.Add(new StringParameter("SQLSERVER", false));
                            parameterConfig.Add(new StringParameter("SQLUSER", false));
                            parameterConfig.Add(new StringParameter("SQLPASSWORD", false));
                            parameterConfig.Add(new StringParameter("SQLTIMEOUT", false));
                            // SQL Express is dropped when the view does not ask for it or a local
                            // instance already exists; only with InstallSqlExpress true and no
                            // local instances does the package stay, with HAS_NO_SQL_CONNECTION
                            // set to 1.
                            if (!sqlViewData.InstallSqlExpress || this.environment.LocalSqlInstances.Any())
                            {
                                engine.DisablePackage("SqlExpress");
                            }
                            else
                            {
                                engine.NumericVariables["HAS_NO_SQL_CONNECTION"] = 1;
                            }
                        }
                        else if (uiView.GetType() == typeof(CustomPath))
                        {
                            // The parameter name follows the view type: CustomPath adds PDIR, and
                            // the branches below add TPDIR, SITENAME and the network adapter
                            // values.
                            parameterConfig.Add(new StringParameter("PDIR", false));
                        }
                        else if (uiView.GetType() == typeof(ThirdPartyCustomPath))
                        {
                            parameterConfig.Add(new StringParameter("TPDIR", false));
                        }
                        else if (uiView.GetType() == typeof(CustomSite))
                        {
                            parameterConfig.Add(new StringParameter("SITENAME", false));
                        }
                        else if (uiView.GetType() == typeof(NetworkAdapterData))
                        {
                            parameterConfig.Add(new StringParameter("NETADAPTERNAME", false));
                            parameterConfig.Add(new StringParameter("IPADDRESS", false));
                            parameterConfig.Add(new StringParameter("MACADDRESS", false));
                        }
                    }
                }

                try
                {
                    // Initialize all critical properties before anything else can happen
                    parameterConfig.Map(args);

                    // The view is created only after Map succeeds, so it starts with the
                    // command-line values already applied.
                    this.ViewContainer.SetView(new PassiveViewInit(this.BundleLog, this, this.commandAction));
                    this.ViewContainer.Load();
                }
                catch (DuplicateParameterException e)
                {
                    // For each of these three parameter errors the exception is logged and Load
                    // goes on to dispose the engine without showing a view, so nothing runs; other
                    // exception types propagate.
                    this.BundleLog.LogException(e);
                }
                catch (MissingRequiredParameterException mre)
                {
                    this.BundleLog.LogException(mre);
                }
                catch (UndefinedParameterException upe)
                {
                    this.BundleLog.LogException(upe);
                }
            }
            else if (this.commandAction == LaunchAction.Layout)
            {
                // Layout maps no parameters and goes straight to the passive view.
                this.ViewContainer.SetView(new PassiveViewInit(this.BundleLog, this, this.commandAction));
                this.ViewContainer.Load();
            }
            else if (this.commandAction == LaunchAction.Uninstall)
            {
                // Uninstall executes nothing here; only the resource message is logged.
                this.BundleLog.LogMessage(Resources.AlreadyUninstalled);
            }
            else
            {
                // Any other action, such as Repair, is reported as invalid parameters and nothing
                // is run.
                this.BundleLog.LogMessage(Resources.InvalidParameters);
            }

            ((IDisposable)engine).Dispose();
        }
    }
}
