/*
 * Passes only when the environment reports a .NET 4 version of at least 4.6.1, and logs why when
 * it fails.
 */
namespace JALBERIO.Setup.Stick.LaunchConditions
{
    public class DotNet461Required : LaunchCondition
    {

        IEnvironment environment;

        public DotNet461Required(ILog log, IEnvironment environment)
            : base(log)
        {
            this.environment = environment;
        }

        public override string ExceptionMessage
        {
            get { return Properties.Resources.DotNet461Required; }
        }

        protected override bool DetermineIfConditionIsMet()
        {
            // Versions compare part by part, so 4.7.2 passes, while 4.6.0 fails because its third
            // part is lower.
            if (environment.Net4Version >= new System.Version(4, 6, 1, 0))
            {
                return true;
            }

            log.LogMessage(".NET 4.6.1 or later was not detected");

            return false;
        }
    }
}
