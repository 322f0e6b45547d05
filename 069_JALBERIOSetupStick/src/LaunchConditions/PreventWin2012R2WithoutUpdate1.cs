/*
 * Launch condition that fails only for a server OS at Windows version 6.3 whose WindowsUpdateLevel
 * is below 1. Every other combination passes, including client systems at 6.3.
 */
using JALBERIO.Setup.Stick.Properties;

namespace JALBERIO.Setup.Stick.LaunchConditions
{
    public class PreventWin2012R2WithoutUpdate1 : LaunchCondition
    {
        IEnvironment environment;

        public PreventWin2012R2WithoutUpdate1(ILog log, IEnvironment environment)
            : base(log)
        {
            this.environment = environment;
        }

        public override string ExceptionMessage
        {
            get
            {
                return Resources.WinServer2012R2U1Required;
            }
        }

        protected override bool DetermineIfConditionIsMet()
        {
            // Example: 6.3, level 0, server gives false; 6.3, level 1, server gives true, and so
            // does 6.3, level 0, client.
            if (environment.WindowsVersion.Major == 6 &&
                 environment.WindowsVersion.Minor == 3 &&
                 environment.WindowsUpdateLevel < 1 &&
                 environment.IsServerOs)
            {
                return false;
            }
            return true;
        }
    }
}
