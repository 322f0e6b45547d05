/*
 * Runs the silent standard setup with no views. For Install it registers the command-line
 * parameters implied by the customization's tabs, maps the arguments, may disable the SqlExpress
 * package and then starts the engine directly through Execute. Layout runs the engine without
 * parameter handling, and Uninstall and other actions only log a message. The engine is disposed
 * right away on the paths that never call Execute, and otherwise in the Complete handler. That
 * handler disposes first and then restarts the machine if a restart is required and ALLOWREBOOT
 * allowed it.
 */
using JALBERIO.Setup.Stick;
using System.Linq;
using JALBERIO.Setup.Stick.CommandLine;
using JALBERIO.Setup.Stick.WiX;
using JALBERIO.Setup.DynamiteBA.UserInterface;
using System.Diagnostics;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;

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
        /// This is set only through the ALLOWREBOOT parameter's callback and is false by default,
        /// so a restart needs an explicit opt-in.
        /// </summary>
        private bool allowReboot;
        private LaunchAction commandAction;
        public StandardStrategy(IEngine engine, ILog bundleLog, Customizations customizations, IEnvironment environment, JALBERIO.Setup.Stick.IIS.ISiteDetector sites, IConditionContainer conditionContainer, LaunchAction commandAction)
        {
            this.engine = engine;
            this.bundleLog = bundleLog;
            this.customizations = customizations;
            this.environment = environment;
            this.conditionContainer = conditionContainer;
            this.commandAction = commandAction;
            this.engine.Status.Complete += Engine_Complete;
        }
        void Engine_Complete(object sender, CompleteEventArgs e)
        {
            // Disposal comes before the restart check, so the engine is released on each
            // completion whether or not a restart follows.
            this.engine.Dispose();
            if (e.RestartRequired != RestartRequireState.NONE && allowReboot)
            {
                ProcessStartInfo procInfo = new ProcessStartInfo("shutdown.exe", "-r -t 0");
                procInfo.CreateNoWindow = true;
                procInfo.UseShellExecute = false;
                Process.Start(procInfo);
            }
        }
        public void Cancel()
        {
        }
        private void SetAllowReboot(bool value)
        {
            allowReboot = value;
        }

        
        public void Load(string[] args = null)
        {

            if(commandAction == Microsoft.Tools.WindowsInstallerXml.Bootstrapper.LaunchAction.Install)
            {
                ParameterCollection parameters = new 
                    ParameterCollection(engine)
                    {new GenericBooleanParameter("ALLOWREBOOT", SetAllowReboot)};
                // This is an alias of parameters, not a copy, so ALLOWREBOOT and the view-driven
                // parameters live in one collection.
                ParameterCollection map = parameters;
                bool hasSqlView = false;
                bool skipSqlExpress = false;

                foreach (var tab in customizations.UIData.Tabs)
                {
                    foreach (var uiElement in tab.Views)
                    {
                        // Matching is by exact type. Each SQL connection view adds the four SQL
                        // parameters, CustomPath adds PDIR, and CustomSite adds SITENAME.
                        if (uiElement.GetType() == typeof(SQLConnectionViewData))
                        {
                            SQLConnectionViewData sqlViewData = (SQLConnectionViewData)uiElement;

                            map.Add(new StringParameter("SQLSERVER"));
                            map.Add(new StringParameter("SQLUSER"));
                            map.Add(new StringParameter("SQLPASSWORD"));
                            map.Add(new StringParameter("SQLTIMEOUT"));

                            //Skip SQL Express if it is not wanted or a SQL instance already exists
                            hasSqlView = true;
                            // Example: InstallSqlExpress true with no local SQL instances keeps
                            // SqlExpress. InstallSqlExpress false, or one existing instance, sets
                            // the skip flag.
                            if (!sqlViewData.InstallSqlExpress || environment.LocalSqlInstances.Any())
                            {
                                skipSqlExpress = true;
                            }
                        }
                        else if (uiElement.GetType() == typeof(CustomPath))
                        {
                            map.Add(new StringParameter("PDIR"));
                        }
                        else if (uiElement.GetType() == typeof(CustomSite))
                        {
                            map.Add(new StringParameter("SITENAME"));
                        }
                    }
                }

                try
                {
                    map.Map(args);
                    // SqlExpress is also disabled when a SQL view exists and the engine holds a
                    // SQLSERVER string variable, regardless of the skip flag.
                    if (skipSqlExpress || (hasSqlView && engine.StringVariables.Contains("SQLSERVER")))
                    {
                        engine.DisablePackage("SqlExpress");
                    }
                    // On success the engine is left alive for Engine_Complete to dispose. Each
                    // catch below disposes right away because Execute was never reached.
                    Execute(commandAction);
                }
                catch (DuplicateParameterException ex)
                {
                    bundleLog.LogException(ex);
                    this.engine.Dispose();
                }
                catch (MissingRequiredParameterException ex)
                {
                    bundleLog.LogException(ex);
                    this.engine.Dispose();
                }
                catch (UndefinedParameterException ex)
                {
                    bundleLog.LogException(ex);
                    this.engine.Dispose();
                }
            }
            else
            {
                if (commandAction == Microsoft.Tools.WindowsInstallerXml.Bootstrapper.LaunchAction.Layout)
                {
                    // Layout returns early, so the dispose at the end of this branch does not run
                    // after the engine has been started.
                    Execute(commandAction);
                    return;
                }
                else if(commandAction == Microsoft.Tools.WindowsInstallerXml.Bootstrapper.LaunchAction.Uninstall)
                {
                    bundleLog.LogMessage(Properties.Resources.AlreadyUninstalled);
                }
                else
                {
                    bundleLog.LogMessage(Properties.Resources.InvalidParameters);
                }
                // This is reached only for Uninstall and unrecognised actions, where no run is
                // started.
                this.engine.Dispose();
            }
        }

        /// <summary>
        /// Launch conditions are looked up for the given action from the condition container and
        /// passed, together with the action, to engine.Run.
        /// </summary>
        public void Execute(LaunchAction action)
        {
            engine.Run(conditionContainer.GetLaunchConditions(action), action);
        }
    }
}
