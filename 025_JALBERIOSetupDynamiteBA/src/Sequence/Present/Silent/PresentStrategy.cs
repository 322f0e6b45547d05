/*
 * Drives an unattended run for a bundle that is already present, and handles only uninstall and
 * repair. The constructor seeds RUNTIMEDIRECTORY and HOSTNAME in the engine and arranges for the
 * engine to be disposed when a run completes. Load registers the SQL command-line parameters when
 * the customization has a SQL connection view, maps the arguments and starts the run through
 * Execute. A mapping error, an Install request or any other action instead logs a message and
 * disposes the engine at once.
 */
using System;
using JALBERIO.Setup.DynamiteBA.Sequence.Standard.Full;
using JALBERIO.Setup.DynamiteBA.UserInterface;
using JALBERIO.Setup.Stick;
using JALBERIO.Setup.Stick.CommandLine;
using JALBERIO.Setup.Stick.UI.Views;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;

namespace JALBERIO.Setup.DynamiteBA.Sequence.Present.Silent
{
    public class PresentStrategy : IStrategy
    {
        private IEngine engine;
        private Customizations customizations;
        private ILog bundleLog;
        private IConditionContainer conditionContainer;
        /// <summary>
        /// Action the bundle was launched with; Load chooses its branch from it.
        /// </summary>
        private LaunchAction commandAction;
        private IEnvironment environment;

        public PresentStrategy(IEngine engine,
                                       Customizations customizations,
                                       ILog bundleLog,
                                       IConditionContainer conditionContainer,
                                       LaunchAction commandAction, 
                                       IEnvironment environment)
        {
            this.engine = engine;
            this.customizations = customizations;
            this.bundleLog = bundleLog;
            this.conditionContainer = conditionContainer;
            this.commandAction = commandAction;
            this.environment = environment;
            // A non-empty RUNTIMEDIRECTORY already in the engine is kept, and only a null or empty
            // one takes the environment's directory; HOSTNAME is always overwritten.
            engine.StringVariables["RUNTIMEDIRECTORY"] = String.IsNullOrEmpty(engine.StringVariables["RUNTIMEDIRECTORY"])
                ? this.environment.RuntimeDirectory : engine.StringVariables["RUNTIMEDIRECTORY"];
            engine.StringVariables["HOSTNAME"] = this.environment.HostName;

            // Execute only starts the run, so disposal after a finished run happens here on
            // Complete.
            engine.Status.Complete += Engine_Complete;
        }

        void Engine_Complete(object sender, CompleteEventArgs e)
        {
            engine.Dispose();
        }

        public void Cancel()
        {
        }

        public void Load(string[] args = null)
        {
            if (commandAction == LaunchAction.Uninstall || commandAction == LaunchAction.Repair)
            {
                ParameterCollection map = new ParameterCollection(engine);
                // Scans every view of every tab; each SQLConnectionViewData, matched by exact
                // type, adds SQLSERVER, SQLUSER, SQLPASSWORD, SQLTIMEOUT and REMOVEDB to the map.
                foreach (TabData t in customizations.UIData.Tabs)
                {
                    foreach (IViewData v in t.Views)
                    {
                        if (v.GetType().Equals(typeof(SQLConnectionViewData)))
                        {
                            map.Add(new StringParameter("SQLSERVER", false));
                            map.Add(new StringParameter("SQLUSER", false));
                            map.Add(new StringParameter("SQLPASSWORD", false));
                            map.Add(new StringParameter("SQLTIMEOUT", false));
                            map.Add(new BooleanParameter("REMOVEDB"));
                        }
                    }
                }
                // Execute runs only if Map succeeds; for the three mapping exceptions the error is
                // logged and the engine disposed without a run, and other exceptions are not
                // caught here.
                try
                {
                    map.Map(args);

                    Execute(commandAction);

                }
                catch (DuplicateParameterException ex)
                {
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
                // Install on an already present bundle gets its own message; any action other than
                // Install, Uninstall or Repair gets the invalid-parameters message.
                if (commandAction == LaunchAction.Install)
                {
                    bundleLog.LogMessage(Properties.Resources.AlreadyInstalled);
                }
                else
                {
                    bundleLog.LogMessage(Properties.Resources.InvalidParameters);
                }
                engine.Dispose();
            }
        }

        public void Execute(LaunchAction action)
        {
            engine.Run(conditionContainer.GetLaunchConditions(action), action);
        }
    }
}
