/*
 * Runs an unattended install, layout or uninstall request against the bundle engine without
 * showing any views. The constructor seeds the RUNTIMEDIRECTORY and HOSTNAME engine variables and
 * subscribes to engine completion. Load accepts command-line parameters only for Install, and the
 * parameters it requires depend on which view types the customization tabs contain. Once those
 * arguments map without error, Execute runs the engine with the launch conditions for the action.
 * When the engine completes it is disposed, and the machine restarts only if a restart is required
 * and ALLOWREBOOT turned rebooting on.
 */
using JALBERIO.Setup.DynamiteBA.Properties;
using JALBERIO.Setup.DynamiteBA.UserInterface;
using JALBERIO.Setup.Stick;
using JALBERIO.Setup.Stick.CommandLine;
using JALBERIO.Setup.Stick.IIS;
using JALBERIO.Setup.Stick.SQL;
using JALBERIO.Setup.Stick.UI;
using JALBERIO.Setup.Stick.UI.Views;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using System;
using System.Linq;

namespace JALBERIO.Setup.DynamiteBA.Sequence.Standard.Silent
{
    public class StandardStrategy : IStrategy
    {
        private ILog bundleLog;
        private IEngine engine;
        private Customizations customizations;
        private IEnvironment environment;
        private IConditionContainer conditionContainer;
        /// <summary>
        /// Starts false by default, so Engine_Complete never restarts the machine unless
        /// SetAllowReboot, the callback given to the ALLOWREBOOT parameter, sets it true.
        /// </summary>
        private bool allowReboot;

        /// <summary>
        /// The action the bundle was launched with; Load branches on it to decide whether
        /// parameters are mapped, the engine runs directly, or nothing runs.
        /// </summary>
        private LaunchAction commandAction;

        public StandardStrategy(IEngine engine, ILog bundleLog, Customizations customizations, IEnvironment environment, ISiteDetector sites,
                                IConditionContainer conditionContainer, LaunchAction commandAction)
        {
            this.engine = engine;
            this.bundleLog = bundleLog;
            this.customizations = customizations;
            this.environment = environment;
            this.conditionContainer = conditionContainer;
            this.commandAction = commandAction;

            // Set Defaults
            engine.StringVariables["RUNTIMEDIRECTORY"] = string.IsNullOrEmpty(engine.StringVariables["RUNTIMEDIRECTORY"]) ? this.environment.RuntimeDirectory : engine.StringVariables["RUNTIMEDIRECTORY"];
            // HOSTNAME is always overwritten with the current host name, whereas the
            // RUNTIMEDIRECTORY line above keeps any non-empty value already in the engine and only
            // falls back to the environment's runtime directory.
            engine.StringVariables["HOSTNAME"] = this.environment.HostName;

            // Completion is the single place where a successful run disposes the engine and
            // possibly reboots, so this subscription must be in place before Execute is called.
            this.engine.Status.Complete += Engine_Complete;
        }

        private void Engine_Complete(object sender, JALBERIO.Setup.Stick.CompleteEventArgs e)
        {
            engine.Dispose();

            // Both conditions must hold: the engine reports any restart state other than None, and
            // the ALLOWREBOOT parameter enabled rebooting.
            if (e.RestartRequired != RestartRequireState.None && allowReboot)
            {
                // "-r -t 0" asks shutdown.exe to restart with a zero-second delay, and it is
                // launched without a window or shell.
                System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo("shutdown.exe", "-r -t 0")
                {
                    CreateNoWindow = true,
                    UseShellExecute = false
                });
            }
        }

        public void Cancel()
        {
            throw new NotImplementedException();
        }

        private void SetAllowReboot(bool value)
        {
            allowReboot = value;
        }

        public void Load(string[] args = null)
        {
            if (commandAction == LaunchAction.Install)
            {
                // The collection always includes ALLOWREBOOT; the loop below adds further
                // parameters only for view types found in the customizations.
                ParameterCollection parameters = new ParameterCollection(engine)
                {
                    new GenericBooleanParameter("ALLOWREBOOT", SetAllowReboot)
                };

                // Views are matched by exact runtime type, so a subclass of these view types adds
                // nothing. For example, a tab holding a CustomPath and a NetworkAdapterData adds
                // PDIR, NETADAPTERNAME, IPADDRESS and MACADDRESS.
                foreach (var tab in customizations.UIData.Tabs)
                {
                    foreach (var view in tab.Views)
                    {
                        if (view.GetType() == typeof(SQLConnectionViewData))
                        {
                            SQLConnectionViewData connViewData = (SQLConnectionViewData)view;
                            // A SQL connection view makes all four SQL parameters non-optional for
                            // a silent install.
                            parameters.Add(new StringParameter("SQLSERVER", optional: false));
                            parameters.Add(new StringParameter("SQLUSER", optional: false));
                            parameters.Add(new StringParameter("SQLPASSWORD", optional: false));
                            parameters.Add(new StringParameter("SQLTIMEOUT", optional: false));

                            // Default State
                            if (!connViewData.InstallSqlExpress || environment.LocalSqlInstances.Any())
                            {
                                // SqlExpress is turned off when the view does not ask for an
                                // Express install, or when at least one local SQL instance already
                                // exists.
                                engine.DisablePackage("SqlExpress");
                            }
                            // Not Default
                            else
                            {
                                // This branch is reached only when InstallSqlExpress is set and no
                                // local instance exists; the package is left enabled and the
                                // engine is told there is no SQL connection.
                                engine.NumericVariables["HAS_NO_SQL_CONNECTION"] = 1;
                            }
                        }
                        else if (view.GetType() == typeof(CustomPath))
                        {
                            parameters.Add(new StringParameter("PDIR", optional: false));
                        }
                        else if (view.GetType() == typeof(ThirdPartyCustomPath))
                        {
                            parameters.Add(new StringParameter("TPDIR", optional: false));
                        }
                        else if (view.GetType() == typeof(CustomSite))
                        {
                            parameters.Add(new StringParameter("SITENAME", optional: false));
                        }
                        else if (view.GetType() == typeof(NetworkAdapterData))
                        {
                            parameters.Add(new StringParameter("NETADAPTERNAME", optional: false));
                            parameters.Add(new StringParameter("IPADDRESS", optional: false));
                            parameters.Add(new StringParameter("MACADDRESS", optional: false));
                        }
                    }
                }

                try
                {
                    // Mapping must succeed before Execute is reached; any of the three parameter
                    // errors below skips the run entirely.
                    parameters.Map(args);
                    Execute(commandAction);
                }
                catch (DuplicateParameterException ex)
                {
                    // Each parameter error is logged and the engine disposed, since
                    // Engine_Complete will not fire for a run that never started.
                    bundleLog.LogException(ex);
                    engine.Dispose();
                }
                catch (MissingRequiredParameterException ex)
                {
                    bundleLog.LogException(ex);
                    engine.Dispose();
                }
                catch (UndefinedParameterException ex)
                {
                    bundleLog.LogException(ex);
                    engine.Dispose();
                }
            }
            else
            {
                if (commandAction == LaunchAction.Layout)
                {
                    // Layout needs no parameters and returns early so the engine is not disposed
                    // here; Engine_Complete handles that once the run finishes.
                    Execute(commandAction);
                    return;
                }
                else if (commandAction == LaunchAction.Uninstall)
                {
                    // A silent uninstall only logs a message and never runs the engine.
                    bundleLog.LogMessage(Resources.AlreadyUninstalled);
                }
                else
                {
                    bundleLog.LogMessage(Resources.InvalidParameters);
                }
                // Reached for Uninstall and any other unsupported action, both of which end
                // without calling Execute.
                engine.Dispose();
            }
        }

        public void Execute(LaunchAction action)
        {
            // The engine receives the launch conditions that the condition container holds for
            // this specific action.
            engine.Run(conditionContainer.GetLaunchConditions(action), action);
        }
    }
}
