/*
 * Launch condition that fails only for a server OS at Windows version 6.1 whose WindowsUpdateLevel
 * is below 1. Any other version, a client OS, or an update level of 1 or more passes.
 */
using JALBERIO.Setup.Stick.Properties;

namespace JALBERIO.Setup.Stick.LaunchConditions
{
    public class PreventWin2008R2WithoutSP1 : LaunchCondition
    {
        IEnvironment environment;

        public PreventWin2008R2WithoutSP1(ILog log, IEnvironment environment)
            : base(log)
        {
            this.environment = environment;
        }

        public override string ExceptionMessage
        {
            get
            {
                return Resources.WinServer2008R2SP1Required;
            }
        }

        protected override bool DetermineIfConditionIsMet()
        {
            // Example: 6.1, level 0, server gives false; 6.1, level 1, server gives true, and so
            // does 6.2, level 0, server.
            if (environment.WindowsVersion.Major == 6 &&
                environment.WindowsVersion.Minor == 1 &&
                environment.WindowsUpdateLevel < 1 &&
                environment.IsServerOs)
            {
                return false;
            }
            return true;
        }
    }
}
