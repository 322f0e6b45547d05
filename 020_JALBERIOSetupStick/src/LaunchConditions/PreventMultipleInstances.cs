using System.Linq;
using System.Diagnostics;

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
            get { return Properties.Resources.ExistingInstanceRunning; }
        }

        protected override bool DetermineIfConditionIsMet()
        {
            // For the WixStdBA and BootstrapperCore bundle *.exe to launch we should see a Process Name called <bundlename>*.exe
            // where the * represents a process identifier, i.e. InstallerBundle.exe3
            // If we were to double click installer *.exe twice, WixStdBA and BootstrapperCore would launch 3 processes

            Process[] instances = Process.GetProcessesByName(Process.GetCurrentProcess().ProcessName);
            log.LogMessage(string.Format("Running instances of this setup detected: {0}", (instances.Count()/3)).ToString());

            return instances.Count() <= 3;
        }
    }
}
