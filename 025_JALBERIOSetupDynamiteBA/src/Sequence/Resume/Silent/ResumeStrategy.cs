/*
 * Resumes a run with no UI. Load starts the engine directly with the stored launch action and the
 * launch conditions the container gives for that action, and the engine is disposed on Complete.
 */
using JALBERIO.Setup.Stick;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;

namespace JALBERIO.Setup.DynamiteBA.Sequence.Resume.Silent
{
    public class ResumeStrategy : IStrategy
    {
        private IEngine engine;
        private ILog bundleLog;
        private LaunchAction commandAction;
        private IConditionContainer conditionContainer;

        public ResumeStrategy(IEngine engine,
                                       ILog bundleLog,
                                       LaunchAction commandAction,
                                       IConditionContainer conditionContainer)
        {
            this.engine = engine;
            this.bundleLog = bundleLog;
            this.commandAction = commandAction;
            this.conditionContainer = conditionContainer;

            // The engine is disposed once a run completes, as the other silent strategies do.
            engine.Status.Complete += Engine_Complete;
        }

        void Engine_Complete(object sender, CompleteEventArgs e)
        {
            engine.Dispose();
        }

        /// <summary>
        /// Command-line arguments are ignored; nothing is mapped before the run starts.
        /// </summary>
        public void Load(string[] args = null)
        {
            Execute(commandAction);
        }

        public void Execute(LaunchAction action)
        {
            engine.Run(conditionContainer.GetLaunchConditions(action), action);
        }

        /// <summary>
        /// Does nothing, so a started run is not stopped from here.
        /// </summary>
        public void Cancel()
        {
        }
    }
}
