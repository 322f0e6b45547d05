/*
 * Passes only on a 64-bit system as reported by the environment, and fails with the unsupported-OS
 * message otherwise; nothing is logged.
 */
namespace JALBERIO.Setup.Stick.LaunchConditions
{
    public class PreventOn32BitOperatingSystem : LaunchCondition
    {
        IEnvironment environment;

        public PreventOn32BitOperatingSystem(ILog log, IEnvironment environment)
            : base(log)
        {
            this.environment = environment;
        }

        public override string ExceptionMessage
        {
            get { return Properties.Resources.UnsupportedOS; }
        }

        protected override bool DetermineIfConditionIsMet()
        {
            return environment.Is64Bit;
        }
    }
}
