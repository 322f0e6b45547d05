/*
 * Resumes without any UI. Load immediately runs the engine for the launch action given at
 * construction, using the launch conditions the condition container supplies for that action. The
 * arguments passed to Load are ignored, and Cancel has no effect.
 */
using JALBERIO.Setup.Stick;
using JALBERIO.Setup.Stick.CommandLine;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;

namespace JALBERIO.Setup.DynamiteBA.Sequence.Resume.Silent
{
    public class ResumeStrategy : IStrategy
    {
        private IEngine engine;
        private LaunchAction commandAction;
        private ILog bundleLog;
        private IConditionContainer conditionContainer;
        
        public ResumeStrategy(IEngine engine, ILog bundleLog, LaunchAction commandAction, IConditionContainer conditionContainer)
        {
            this.engine = engine;
            this.bundleLog = bundleLog;
            this.commandAction = commandAction;
            this.conditionContainer = conditionContainer;
        }

        public void Load(string[] args = null)
        {
            Execute(commandAction);
        }

        public void Execute(LaunchAction action)
        {
            engine.Run(conditionContainer.GetLaunchConditions(action), action); 
        }

        public void Cancel()
        {
        }
    }
}
