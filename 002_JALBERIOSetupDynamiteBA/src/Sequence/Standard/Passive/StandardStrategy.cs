/*
 * Runs the passive standard setup from a command-line launch action. For Install it registers the
 * accepted command-line parameters, maps the arguments, decides whether the SqlExpress package is
 * disabled and then shows the passive initial view. SQL, path and site parameters are added only
 * when the customization's tabs contain the matching view data. Layout skips the parameter
 * handling, while Uninstall and any other action only log a message. A Complete handler subscribed
 * in the constructor restarts the machine when the engine reports a required restart and
 * ALLOWREBOOT enabled it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using JALBERIO.Setup.Stick;
using JALBERIO.Setup.Stick.CommandLine;
using JALBERIO.Setup.Stick.UI;
using JALBERIO.Setup.Stick.UI.Views;
using JALBERIO.Setup.Stick.Strategies;
using JALBERIO.Setup.DynamiteBA.UserInterface;
using JALBERIO.Setup.Stick.SQL;
using System.Diagnostics;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using JALBERIO.Setup.Stick.IIS;

namespace JALBERIO.Setup.DynamiteBA.Sequence.Standard.Passive
{
    public class StandardStrategy : ViewStrategyBase
    {
        private Customizations customizations;
        private IEnvironment environment;
        /// <summary>
        /// This stays false unless the setter passed to the ALLOWREBOOT parameter changes it. While
        /// it is false, a required restart is never triggered here.
        /// </summary>
        private bool allowReboot;
        private LaunchAction commandAction;

        public StandardStrategy(IEngine engine, IViewContainer viewContainer, IProgressView passiveProgressView, IExceptionView passiveExceptionView, ILog bundleLog, Customizations customizations, List<SqlServerInstance> sqlInstances, ISqlServerConnector conn, ISiteDetector sites, IEnvironment environment, IConditionContainer conditionContainer, LaunchAction commandAction) : base(engine, viewContainer, passiveExceptionView, passiveProgressView, bundleLog, conditionContainer)
        {
            this.customizations = customizations;
            this.environment = environment;
            this.commandAction = commandAction;


            // The handler is subscribed once per instance, so the reboot check runs on every
            // completion the engine reports.
            this.engine.Status.Complete += Status_Complete;
        }

        void Status_Complete(object sender, CompleteEventArgs e)
        {
            // Both conditions must hold: a restart state other than NONE, and the ALLOWREBOOT
            // opt-in. The arguments -r -t 0 restart with zero delay, and no window is shown
            // because shell execution is off.
            if (e.RestartRequired != RestartRequireState.NONE && allowReboot)
            {
                ProcessStartInfo procInfo = new ProcessStartInfo("shutdown.exe", "-r -t 0");
                procInfo.CreateNoWindow = true;
                procInfo.UseShellExecute = false;
                Process.Start(procInfo);
            }
        }
        private void SetAllowReboot(bool value)
        {
            allowReboot = value;
        }

        public override void Load(string[] args = null)
        {
            if (commandAction == LaunchAction.Install)
            {
                var parameterSet = new ParameterCollection(engine)
                {new GenericBooleanParameter("ALLOWREBOOT", SetAllowReboot)};
                // This is only an alias: both names refer to one collection, so ALLOWREBOOT stays
                // registered alongside the parameters added below.
                var customizationBaseSet = parameterSet;
                bool hasSqlView = false;
                bool skipSqlExpress = false;

                foreach (var tab in customizations.UIData.Tabs)
                {
                    foreach (var uiElement in tab.Views)
                    {
                        // The comparison is by exact type, so a subclass of one of these view-data
                        // types adds no parameters.
                        if (uiElement.GetType() == typeof(SQLConnectionViewData))
                        {
                            SQLConnectionViewData sqlViewData = (SQLConnectionViewData)uiElement;

                            customizationBaseSet.Add(new StringParameter("SQLSERVER"));
                            customizationBaseSet.Add(new StringParameter("SQLUSER"));
                            customizationBaseSet.Add(new StringParameter("SQLPASSWORD"));
                            customizationBaseSet.Add(new StringParameter("SQLTIMEOUT"));

                            //Skip SQL Express if it is not wanted or a SQL instance already exists
                            hasSqlView = true;
                            // Example: InstallSqlExpress true with no local SQL instances keeps
                            // SqlExpress. Either InstallSqlExpress false or one existing local
                            // instance sets the skip flag.
                            if (!sqlViewData.InstallSqlExpress || environment.LocalSqlInstances.Any())
                            {
                                skipSqlExpress = true;
                            }
                        }
                        else if (uiElement.GetType() == typeof(CustomPath))
                        {
                            customizationBaseSet.Add(new StringParameter("PDIR"));
                        }
                        else if (uiElement.GetType() == typeof(CustomSite))
                        {
                            customizationBaseSet.Add(new StringParameter("SITENAME"));
                        }
                    }
                }

                try
                {
                    // Mapping runs before the SQLSERVER check below. If it throws one of the three
                    // parameter exceptions caught here, the exception is logged, SqlExpress is not
                    // disabled and no view is shown.
                    customizationBaseSet.Map(args);
                    // SqlExpress is also disabled when a SQL view exists and the engine already
                    // holds a SQLSERVER string variable, even if installing it was wanted and no
                    // local instance exists.
                    if (skipSqlExpress || (hasSqlView && engine.StringVariables.Contains("SQLSERVER")))
                    {
                        engine.DisablePackage("SqlExpress");
                    }
                    ViewContainer.SetView(new PassiveViewInit(this.BundleLog, this, commandAction));
                    ViewContainer.Load();
                }
                catch (DuplicateParameterException ex)
                {
                    this.BundleLog.LogException(ex);
                }
                catch (MissingRequiredParameterException ex)
                {
                    this.BundleLog.LogException(ex);
                }
                catch (UndefinedParameterException ex)
                {
                    this.BundleLog.LogException(ex);
                }
            }
            else
            {
                // Layout shows the same passive view without any parameter mapping or SqlExpress
                // decision.
                if (commandAction == LaunchAction.Layout)
                {
                    ViewContainer.SetView(new PassiveViewInit(this.BundleLog, this, commandAction));
                    ViewContainer.Load();
                }
                else if (commandAction == LaunchAction.Uninstall)
                {
                    this.BundleLog.LogMessage(Properties.Resources.AlreadyUninstalled);
                }
                else
                {
                    this.BundleLog.LogMessage(Properties.Resources.InvalidParameters);
                }
            }
            // Disposal runs on every path, including after a logged parameter error or after the
            // uninstall or invalid-action message. It happens only once ViewContainer.Load has
            // returned.
            engine.Dispose();
        }
    }
}
