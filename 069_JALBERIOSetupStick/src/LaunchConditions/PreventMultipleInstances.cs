/*
 * Launch condition that counts the processes sharing the current process's name, itself included,
 * and passes while that count is at most 3.
 */
using System.Diagnostics;
using System.Linq;
using Props = JALBERIO.Setup.Stick.Properties;

namespace JALBERIO.Setup.Stick.LaunchConditions
{
    public class PreventMultipleInstances : LaunchCondition
    {
        public PreventMultipleInstances(ILog log)
            : base(log)
        {

        }

        public override string ExceptionMessage
        {
            get
            {
                return Props.Resources.ExistingInstanceRunning;
            }
        }

        protected override bool DetermineIfConditionIsMet()
        {
            // The logged figure is the count divided by 3 with integer division, so 7 processes
            // log 2 and then fail the check below.
            log.LogMessage(string.Format("Running instances of this setup detected: {0}",
                Process.GetProcessesByName(Process.GetCurrentProcess().ProcessName).Count() / 3));

            return Process.GetProcessesByName(Process.GetCurrentProcess().ProcessName).Count() <= 3;
        }
    }
}
