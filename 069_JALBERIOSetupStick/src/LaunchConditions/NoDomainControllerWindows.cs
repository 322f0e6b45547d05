/*
 * Launch condition that fails on a machine the environment reports as a domain controller; it logs
 * that the check ran, returns the negated flag, and uses a fixed resource text on failure.
 */
using Props = JALBERIO.Setup.Stick.Properties;

namespace JALBERIO.Setup.Stick.LaunchConditions
{
    public class NoDomainControllerWindows : LaunchCondition
    {
        private IEnvironment environment;

        public NoDomainControllerWindows(ILog log, IEnvironment environment)
            : base(log)
        {
            this.environment = environment;
        }


        public override string ExceptionMessage
        {
            get
            {
                return Props.Resources.NoDomainControllerWindows;
            }
        }

        protected override bool DetermineIfConditionIsMet()
        {
            log.LogMessage(@"Checking to see if the local machine is a domain controller.");
            return !environment.IsDomainController;
        }
    }
}
