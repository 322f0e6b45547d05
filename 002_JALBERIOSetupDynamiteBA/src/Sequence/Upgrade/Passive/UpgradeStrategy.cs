/*
 * Runs an upgrade behind the passive UI. Load acts only when the command-line action is Install.
 * It builds a parameter map that starts with ALLOWREBOOT and adds SQL, directory and site
 * parameters for each matching view type in the customized tabs. It then maps the arguments and
 * shows the passive init view. Mapping errors are logged and shown through the passive exception
 * view. In both cases the view container is loaded and the engine is disposed. The constructor
 * subscribes to engine completion, and that handler restarts the machine when a restart is
 * required and ALLOWREBOOT enabled it.
 */
using JALBERIO.Setup.Stick;
using JALBERIO.Setup.Stick.CommandLine;
using JALBERIO.Setup.Stick.SQL;
using JALBERIO.Setup.Stick.Strategies;
using JALBERIO.Setup.Stick.UI;
using JALBERIO.Setup.Stick.UI.Views;
using JALBERIO.Setup.DynamiteBA.UserInterface;
using System;
using System.Diagnostics;
using JALBERIO.Setup.DynamiteBA.Properties;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;

namespace JALBERIO.Setup.DynamiteBA.Sequence.Upgrade.Passive {
    public class UpgradeStrategy : ViewStrategyBase {
		#region private fields

        private Customizations customizations;
        private ISqlServerConnector conn;
        private IEnvironment environment;
        private LaunchAction commandAction;
        /// <summary>
        /// Stays false unless mapping the command line calls SetAllowReboot through the ALLOWREBOOT
        /// parameter. It is read only in Status_Complete.
        /// </summary>
        private bool allowReboot = false;
		#endregion

        public UpgradeStrategy(IEngine engine, IViewContainer viewContainer, IExceptionView passiveExceptionView, IProgressView passiveProgressView,
                        ILog bundleLog, Customizations customizations, ISqlServerConnector conn,
                        IConditionContainer conditionContainer, IEnvironment environment,
                        LaunchAction commandAction) :
                base(engine, viewContainer, passiveExceptionView, passiveProgressView, bundleLog, conditionContainer) {
            this.customizations = customizations;
            this.conn = conn;
            this.environment = environment;
            this.commandAction = commandAction;
            
            // Subscribed in the constructor, so every completion of this engine goes through the
            // reboot check, whatever started the run.
            this.engine.Status.Complete += Status_Complete;
        }

        private void Status_Complete(object sender, CompleteEventArgs e) {
            // Both conditions must hold. For example, when a restart is required but ALLOWREBOOT
            // was not given, no restart is started here. "-r -t 0" restarts with zero delay.
            if (e.RestartRequired != RestartRequireState.None && allowReboot) {
                Process.Start(new ProcessStartInfo("shutdown.exe", "-r -t 0") {
                    CreateNoWindow = true,
                    UseShellExecute = false
                });
            }
        }

        /// <summary>
        /// Used as the ALLOWREBOOT callback, so that Map can set the field while parsing arguments.
        /// </summary>
        private void SetAllowReboot(Boolean value) { allowReboot = value; }

        public override void Load(string[] args = null) {
            // Any other action logs the invalid-parameters resource text and disposes the engine
            // without showing a view.
            if (this.commandAction == LaunchAction.Install) {
                var map = new ParameterCollection(engine) {
                        new GenericBooleanParameter("ALLOWREBOOT", SetAllowReboot)
                    };

                foreach (var tab in customizations.UIData.Tabs) {
                    foreach (var view in tab.Views) {
                        // Uses an exact runtime type match, so a subclass of these view data types
                        // adds no parameters.
                        if (view.GetType().Equals(typeof(SQLConnectionViewData))) {
                            map.Add(new StringParameter("SQLSERVER"));
                            map.Add(new StringParameter("SQLUSER"));
                            map.Add(new StringParameter("SQLPASSWORD"));
                            map.Add(new StringParameter("SQLTIMEOUT"));
                            // When the UI contains an SQL connection view, the SqlExpress package
                            // is disabled for this run.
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
                    // Parses args against the registered parameters, and the ALLOWREBOOT callback
                    // fires in this call. If Map throws, SetView is skipped.
                    map.Map(args);
                    ViewContainer.SetView(new PassiveViewInit(BundleLog, this, commandAction));
                }
                catch (DuplicateParameterException e) {
                    /*
                     * This exception occurs when the specified parameter has been provided in the command line more then once.
                     */
                    BundleLog.LogException(e);
                    // Each of the three catches logs the exception and then shows its message
                    // through the base DisplayException.
                    DisplayException(new[] { e.Message });
                }
                catch (MissingRequiredParameterException e) {
                    /*
                     * This exception occurs when one or more required parameters are not specified in the command line.
                     */
                    BundleLog.LogException(e);
                    DisplayException(new[] { e.Message });
                }
                catch (UndefinedParameterException e) {
                    /*
                     * This exception occurs when one or more unknown parameters were provided in the command line.
                     */
                    BundleLog.LogException(e);
                    DisplayException(new[] { e.Message });
                }
                
                // Reached after success or after any of the three caught exceptions. Other
                // exception types propagate past this line.
                ViewContainer.Load();
                engine.Dispose();
            }
            else {
                BundleLog.LogMessage(Resources.InvalidParameters);
                engine.Dispose();
            }
        }
    }
}
