using Props = JALBERIO.Setup.Stick.Properties;

namespace JALBERIO.Setup.Stick.LaunchConditions
{
    public class DotNet461Required : LaunchCondition
    {
        private IEnvironment environment;

        public DotNet461Required(ILog log, IEnvironment environment)
            : base(log)
        {
            this.environment = environment;
        }

        public override string ExceptionMessage
        {
            get
            {
                return Props.Resources.DotNet461Required;
            }
        }

        protected override bool DetermineIfConditionIsMet()
        {
            // 4.6.1 itself passes. Version comparison is by component, so 4.6.2 and 4.7 also pass.
            if (environment.Net4Version >= new System.Version(4, 6, 1, 0))
            {
                return true;
            }

            log.LogMessage(".NET 4.6.1 or later was not detected");
            return false;
        }
    }
}
