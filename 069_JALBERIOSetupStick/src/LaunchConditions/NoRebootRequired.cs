/*
 * Launch condition that holds only when no reboot is pending. The bundle must not have been
 * started with the RebootPending resume type, and the engine's RebootPending variable must be 0.
 */
using JALBERIO.Setup.Stick.Properties;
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
            get
            {
                return Resources.RebootRequired;
            }
        }

        protected override bool DetermineIfConditionIsMet()
        {
            log.LogMessage("Checking for pending reboots");
            bool notResumingFromARestart = engine.BootstrapperApplication.Command.Resume != ResumeType.RebootPending;
            // EvaluateCondition is true when RebootPending is 0, so the negation flags a pending
            // system reboot.
            bool systemPendingReboot = !engine.EvaluateCondition("RebootPending = 0");

            return notResumingFromARestart && !systemPendingReboot;
        }
    }
}
