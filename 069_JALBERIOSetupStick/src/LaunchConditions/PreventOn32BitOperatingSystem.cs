/*
 * Launch condition that is met only when IEnvironment.Is64Bit reports a 64-bit system; otherwise
 * the UnsupportedOS resource gives the failure message.
 */
using JALBERIO.Setup.Stick.Properties;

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
            get
            {
                return Resources.UnsupportedOS;
            }
        }

        protected override bool DetermineIfConditionIsMet()
        {
            return environment.Is64Bit;
        }
    }
}
