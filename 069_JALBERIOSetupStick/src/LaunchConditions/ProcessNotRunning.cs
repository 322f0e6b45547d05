/*
 * Launch condition that passes only when no process with the given name is running. The process
 * name appears in the log lines, while the separate display name goes into the failure text.
 */
using System.Diagnostics;
using System.Linq;
using Props = JALBERIO.Setup.Stick.Properties;

namespace JALBERIO.Setup.Stick.LaunchConditions
{
    public class ProcessNotRunning : LaunchCondition
    {
        #region Fields
        private string processName;
        private string displayName;
        #endregion

        public ProcessNotRunning(ILog log, string processName, string displayName)
            : base(log)
        {
            this.log = log;
            this.processName = processName;
            this.displayName = displayName;
        }

        public override string ExceptionMessage
        {
            get
            {
                return string.Format(Props.Resources.ProcessNeedsToBeClosed, displayName);
            }
        }

        protected override bool DetermineIfConditionIsMet()
        {
            // One matching process is enough to fail the check; the lookup expects a process name
            // without its file extension.
            if (Process.GetProcessesByName(processName).Any())
            {
                log.LogMessage(@"'" + processName + @"' process is running");
                return false;
            }
            else
            {
                log.LogMessage(@"'" + processName + @"' process is not running");
                return true;
            }
        }
    }
}
