/*
 * Launch condition that fails only for a client OS at Windows version 6.3 whose WindowsUpdateLevel
 * is below 1. Server systems and every other version pass.
 */
using JALBERIO.Setup.Stick.Properties;

namespace JALBERIO.Setup.Stick.LaunchConditions
{
    public class PreventWin81WithoutUpdate1 : LaunchCondition
    {
        IEnvironment environment;

        public PreventWin81WithoutUpdate1(ILog log, IEnvironment environment)
            : base(log)
        {
            this.environment = environment;
        }

        public override string ExceptionMessage
        {
            get
            {
                return Resources.Win81U1Required;
            }
        }

        protected override bool DetermineIfConditionIsMet()
        {
            // Example: 6.3, level 0, client gives false; 6.3, level 1, client gives true, and so
            // does 6.3, level 0, server.
            if (environment.WindowsVersion.Major == 6 &&
                environment.WindowsVersion.Minor == 3 &&
                environment.WindowsUpdateLevel < 1 &&
                !environment.IsServerOs)
            {
                return false;
            }
            return true;
        }
    }
}
