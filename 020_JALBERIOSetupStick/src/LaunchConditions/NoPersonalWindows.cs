/*
 * Passes only when the environment reports that Windows is not a personal edition, and fails with
 * a fixed resource message otherwise.
 */
namespace JALBERIO.Setup.Stick.LaunchConditions
{
    public class NoPersonalWindows : LaunchCondition
    {
        IEnvironment environment;

        public NoPersonalWindows(ILog log, IEnvironment environment)
            : base(log)
        {
            this.environment = environment;
        }

        public override string ExceptionMessage
        {
            get { return Properties.Resources.NoPersonalWindows; }
        }

        protected override bool DetermineIfConditionIsMet()
        {
            log.LogMessage("Checking to see if Windows is a personal edition.");
            return !environment.IsPersonalWindows;
        }
    }
}
