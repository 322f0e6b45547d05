/*
 * Launch condition that fails only for a client OS, meaning not a server, at Windows version 6.1
 * with WindowsUpdateLevel below 1. Servers and other versions always pass.
 */
using JALBERIO.Setup.Stick.Properties;

namespace JALBERIO.Setup.Stick.LaunchConditions
{
    public class PreventWin7WithoutSP1 : LaunchCondition
    {
        IEnvironment environment;

        public PreventWin7WithoutSP1(ILog log, IEnvironment environment)
            : base(log)
        {
            this.environment = environment;
        }

        public override string ExceptionMessage
        {
            get
            {
                return Resources.Win7SP1Required;
            }
        }

        protected override bool DetermineIfConditionIsMet()
        {
            // Example: 6.1, level 0, client gives false; 6.1, level 0, server gives true, and so
            // does 6.1, level 1, client.
            if (environment.WindowsVersion.Major == 6 &&
                environment.WindowsVersion.Minor == 1 &&
                environment.WindowsUpdateLevel < 1 &&
                !environment.IsServerOs)
            {
                return false;
            }
            return true;
        }
    }
}
