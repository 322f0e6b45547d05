/*
 * Fails while a reboot is pending, which is detected in either of two ways below, and uses a fixed
 * resource message.
 */
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;

namespace JALBERIO.Setup.Stick.LaunchConditions
{
    public class NoRebootRequired : LaunchCondition
    {

        IEngine engine;

        public NoRebootRequired(ILog log, IEngine engine)
            : base(log)
        {
            this.engine = engine;
        }

        public override string ExceptionMessage
        {
            get { return Properties.Resources.RebootRequired; }
        }

        protected override bool DetermineIfConditionIsMet()
        {
            log.LogMessage("Checking for pending reboots");

            // Fails if the bundle was resumed with the RebootPending resume type, or if
            // "RebootPending = 0" is false, meaning the Burn variable holds a nonzero value.
            if (engine.BootstrapperApplication.Command.Resume == ResumeType.RebootPending ||
                !engine.EvaluateCondition("RebootPending = 0")
                )
                return false;

            return true;
        }
    }
}
