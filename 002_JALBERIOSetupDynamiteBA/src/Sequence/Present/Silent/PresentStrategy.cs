/*
 * Runs the silent maintenance path, which has no UI. Only Repair and Uninstall go ahead. Install
 * is logged as already present, and any other action is logged as invalid. For Repair and
 * Uninstall, command-line parameters are declared according to the configured tabs, the supplied
 * arguments are mapped, and the engine is run with the launch conditions for that action. The
 * engine is disposed in one of two ways: directly after a logged message or parse error, or, after
 * a run, by the handler attached to the engine's Complete event.
 */
using System;
using System.Windows.Threading;

using JALBERIO.Setup.DynamiteBA.UserInterface;
using JALBERIO.Setup.Stick;
using JALBERIO.Setup.Stick.CommandLine;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;

namespace JALBERIO.Setup.DynamiteBA.Sequence.Present.Silent
{
    public class PresentStrategy : IStrategy
    {
        private IEngine engine;
        private Customizations customizations;
        private ILog bundleLog;
        private IConditionContainer conditionContainer;
        private LaunchAction commandAction;

        public PresentStrategy(IEngine engine, Customizations customizations,
            ILog bundleLog, IConditionContainer conditionContainer, LaunchAction commandAction)
        {
            this.engine = engine;
            this.customizations = customizations;
            this.bundleLog = bundleLog;
            this.conditionContainer = conditionContainer;
            this.commandAction = commandAction;
            // Load does not dispose the engine after calling Execute, so this handler is what
            // releases the engine once a run reports completion.
            engine.Status.Complete += new EventHandler<CompleteEventArgs>(Engine_Complete);
        }

        private void Engine_Complete(object sender, CompleteEventArgs e)
        {
            engine.Dispose();
        }

        public void Cancel()
        {
        }

        public void Load(string[] args = null)
        {
            if (commandAction == LaunchAction.Repair || commandAction == LaunchAction.Uninstall)
            {
                var commandLineParser = new ParameterCollection(engine);

                // The SQL parameters are declared only when some tab contains a
                // SQLConnectionViewData view; otherwise the collection passed to Map has no
                // declared parameters.
                foreach (TabData data in customizations.UIData.Tabs)
                {
                    foreach (IViewData datum in data.Views)
                    {
                        // This is an exact type comparison, so a subclass of SQLConnectionViewData
                        // does not trigger these declarations.
                        if (datum.GetType().Equals(typeof(SQLConnectionViewData)))
                        {
                            commandLineParser.Add(new StringParameter("SQLSERVER", false));
                            commandLineParser.Add(new StringParameter("SQLUSER", false));
                            commandLineParser.Add(new StringParameter("SQLPASSWORD", false));
                            commandLineParser.Add(new StringParameter("SQLTIMEOUT", false));
                            commandLineParser.Add(new BooleanParameter("REMOVEDB"));
                        }
                    }
                }
                try
                {
                    // If mapping throws one of the three caught exceptions, Execute is skipped;
                    // the error is logged and the engine is disposed.
                    commandLineParser.Map(args);

                    //enter repair/uninstall logic
                    Execute(commandAction);
                }
                catch(DuplicateParameterException dpe)
                {
                    bundleLog.LogException(dpe);
                    engine.Dispose();
                }
                catch (MissingRequiredParameterException mrpe)
                {
                    bundleLog.LogException(mrpe);
                    engine.Dispose();
                }
                catch (UndefinedParameterException upe)
                {
                    bundleLog.LogException(upe);
                    engine.Dispose();
                }
            }
            else if(commandAction == LaunchAction.Install)
            {
                // Install is not performed on this path; the message is logged and the engine is
                // released straight away.
                bundleLog.LogMessage(Properties.Resources.AlreadyInstalled);
                engine.Dispose();
            }
            else
            {
                bundleLog.LogMessage(Properties.Resources.InvalidParameters);
                engine.Dispose();
            }
        }

        public void Execute(LaunchAction action)
        {
            // Runs the engine with the launch conditions the condition container supplies for the
            // requested action.
            engine.Run(conditionContainer.GetLaunchConditions(action), action);
        }
    }
}
