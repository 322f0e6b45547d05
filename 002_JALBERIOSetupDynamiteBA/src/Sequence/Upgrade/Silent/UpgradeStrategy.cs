/*
 * Runs an upgrade with no UI. Load builds the same parameter map as the passive path and runs only
 * for the Install action. On success it calls Execute, which runs the engine with the launch
 * conditions for that action. Parameter errors are only logged, and then the engine is disposed.
 * The completion handler disposes the engine and then restarts the machine if a restart is
 * required and ALLOWREBOOT allowed it.
 */
using System;
using System.Diagnostics;
using JALBERIO.Setup.Stick;
using JALBERIO.Setup.Stick.UI;
using JALBERIO.Setup.Stick.UI.Views;
using JALBERIO.Setup.Stick.CommandLine;
using JALBERIO.Setup.Stick.SQL;
using JALBERIO.Setup.Stick.Strategies;
using JALBERIO.Setup.DynamiteBA.UserInterface;
using JALBERIO.Setup.DynamiteBA.Properties;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using System.Runtime.ExceptionServices;
using System.Windows.Threading;
using JALBERIO.Setup.Stick.IIS;

namespace JALBERIO.Setup.DynamiteBA.Sequence.Upgrade.Silent {
    public class UpgradeStrategy : IStrategy {
		#region private fields

        private IEngine engine;
        private Customizations customizations;
        private ILog bundleLog;
        private IConditionContainer conditionContainer;
        private LaunchAction commandAction;
        /// <summary>
        /// Stays false unless the ALLOWREBOOT parameter sets it during Map.
        /// </summary>
        private bool allowReboot = false;
		#endregion

        public UpgradeStrategy(IEngine engine, Customizations customizations, ILog bundleLog,
                                IConditionContainer conditionContainer, LaunchAction commandAction) {
            this.engine = engine;
            this.customizations = customizations;
            this.bundleLog = bundleLog;
            this.conditionContainer = conditionContainer;
            this.commandAction = commandAction;

            this.engine.Status.Complete += Engine_Complete;
        }

        public void Cancel() {
        }

        public void Execute(LaunchAction action) {
            // Launch conditions are looked up for the action passed in, so callers can run actions
            // other than the command action.
            engine.Run(conditionContainer.GetLaunchConditions(action), action);
        }

        private void SetAllowReboot(Boolean value) { allowReboot = value; }

        public void Load(string[] args = null) {
            // A non-Install action logs the invalid-parameters text and disposes the engine, so
            // nothing runs.
            if (this.commandAction == LaunchAction.Install) {
                var map = new ParameterCollection(engine) {
                        new GenericBooleanParameter("ALLOWREBOOT", SetAllowReboot)
                    };

                foreach (var tab in customizations.UIData.Tabs) {
                    foreach (var view in tab.Views) {
                        if (view.GetType().Equals(typeof(SQLConnectionViewData))) {
                            map.Add(new StringParameter("SQLSERVER"));
                            map.Add(new StringParameter("SQLUSER"));
                            map.Add(new StringParameter("SQLPASSWORD"));
                            map.Add(new StringParameter("SQLTIMEOUT"));
                            // Same rule as the passive path: an SQL connection view disables the
                            // SqlExpress package.
                            engine.DisablePackage("SqlExpress");
                        }
                        else if (view.GetType().Equals(typeof(CustomPath))) {
                            map.Add(new StringParameter("PDIR"));
                        }
                        else if (view.GetType().Equals(typeof(CustomSite))) {
                            map.Add(new StringParameter("SITENAME"));
                        }
                    }
                }
                
                try {
                    map.Map(args);
                    // commandAction is always Install at this point because of the check above.
                    Execute(this.commandAction);
                }
                catch (DuplicateParameterException e) {
                    // With no UI, logging and disposing ends the run, and engine.Run is never
                    // called.
                    bundleLog.LogException(e);
                    engine.Dispose();
                }
                catch (MissingRequiredParameterException e) {
                    bundleLog.LogException(e);
                    engine.Dispose();
                }
                catch (UndefinedParameterException e) {
                    bundleLog.LogException(e);
                    engine.Dispose();
                }
            }
            else {
                bundleLog.LogMessage(Resources.InvalidParameters);
                engine.Dispose();
            }
        }

        private void Engine_Complete(object sender, CompleteEventArgs e) {
            // Disposed before the reboot check. The check uses only the event args and the
            // allowReboot field.
            engine.Dispose();

            if (e.RestartRequired != RestartRequireState.None && allowReboot) {
                Process.Start(new ProcessStartInfo("shutdown.exe", "-r -t 0") {
                    CreateNoWindow = true,
                    UseShellExecute = false
                });
            }
        }
    }
}
