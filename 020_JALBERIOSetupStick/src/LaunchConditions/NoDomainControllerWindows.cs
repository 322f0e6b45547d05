/*
 * Passes only when the environment reports that this machine is not a domain controller; the flag
 * itself comes from IEnvironment.
 */
namespace JALBERIO.Setup.Stick.LaunchConditions
{
    public class NoDomainControllerWindows : LaunchCondition
    {
        IEnvironment environment;

        public NoDomainControllerWindows(ILog log, IEnvironment environment)
            : base(log)
        {
            this.environment = environment;
        }

        public override string ExceptionMessage
        {
            get { return Properties.Resources.NoDomainControllerWindows; }
        }

        protected override bool DetermineIfConditionIsMet()
        {
            log.LogMessage("Checking to see if the local machine is a domain controller.");
            return !environment.IsDomainController;
        }
    }
}
