/*
 * Fails while any process with the given name is running. The failure message names the process by
 * its display name, not by the process name.
 */
using System.Linq;
using System.Diagnostics;

namespace JALBERIO.Setup.Stick.LaunchConditions
{
    public class ProcessNotRunning : LaunchCondition
    {
        string processName;
        string displayName;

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
                return string.Format(Properties.Resources.ProcessNeedsToBeClosed, displayName);
            }
        }

        protected override bool DetermineIfConditionIsMet()
        {
            // GetProcessesByName matches the name without its ".exe" extension, so "notepad" finds
            // notepad.exe; a single instance is enough to fail.
            if (Process.GetProcessesByName(processName).Any())
            {
                log.LogMessage("'" + processName + "' process is running");
                return false;
            }
            else
            {
                log.LogMessage("'" + processName + "' process is not running");
            }

            return true;
        }
    }
}
