/*
 * Launch condition that fails when the environment reports a personal edition of Windows; it logs
 * that the check ran, returns the negated flag, and uses a fixed resource text on failure.
 */
using Props = JALBERIO.Setup.Stick.Properties;

namespace JALBERIO.Setup.Stick.LaunchConditions
{
    public class NoPersonalWindows : LaunchCondition
    {
        private IEnvironment environment;

        public NoPersonalWindows(ILog log, IEnvironment environment)
            : base(log)
        {
            this.environment = environment;
        }

        public override string ExceptionMessage
        {
            get
            {
                return Props.Resources.NoPersonalWindows;
            }
        }

        protected override bool DetermineIfConditionIsMet()
        {
            log.LogMessage(@"Checking to see if Windows is a personal edition.");
            return !environment.IsPersonalWindows;
        }
    }
}
