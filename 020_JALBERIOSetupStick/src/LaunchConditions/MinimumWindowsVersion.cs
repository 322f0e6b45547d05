/*
 * Passes when the environment's Windows version is at least the caller's minimum and logs both
 * versions either way; the caller also supplies the failure text.
 */
using System;

namespace JALBERIO.Setup.Stick.LaunchConditions
{
    public class MinimumWindowsVersion : LaunchCondition
    {

        Version minimumVersionSupported;
        IEnvironment environment;
        string message;

        public MinimumWindowsVersion(ILog log, Version minimumVersionSupported, string message, IEnvironment environment)
            : base(log)
        {
            this.minimumVersionSupported = minimumVersionSupported;
            this.message = message;
            this.environment = environment;
        }

        public override string ExceptionMessage
        {
            get { return message; }
        }

        protected override bool DetermineIfConditionIsMet()
        {
            // Version ordering compares major, minor, build and revision in turn, so with a
            // minimum of 6.3 a version of 10.0 passes and 6.1 fails.
            if (environment.WindowsVersion >= minimumVersionSupported)
            {
                log.LogMessage("Windows version '" + environment.WindowsVersion.ToString() + "' is greater than or equal to the minimum required version '" + minimumVersionSupported.ToString() + "'");
                return true;
            }

            log.LogMessage("Windows version '" + environment.WindowsVersion.ToString() + "' is less than the minimum required version '" + minimumVersionSupported.ToString() + "'");

            return false;
        }
    }
}
