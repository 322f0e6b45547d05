/*
 * Passes when the host name is 1 to 15 characters long, starts with an ASCII letter, and after
 * that holds only letters, digits and hyphens.
 */
using System;
using System.Text.RegularExpressions;

namespace JALBERIO.Setup.Stick.LaunchConditions
{
    public class GarvevexDnsNameRequirement : LaunchCondition
    {
        IEnvironment environment;

        public GarvevexDnsNameRequirement(ILog log, IEnvironment environment)
            : base(log)
        {
            this.environment = environment;
        }

        public override string ExceptionMessage { 
            get { return String.Format(Properties.Resources.GarvevexDnsNameRequirement, environment.HostName); } 
        }

        protected override bool DetermineIfConditionIsMet()
        {
            // For example, "SRV-01" matches, while "1SRV" (leading digit) and "SRV_01"
            // (underscore) do not; a 16-character name exceeds the {0,14} bound.
            Regex r = new Regex("^[A-Za-z][A-Za-z0-9-]{0,14}$");

            if (r.Match(environment.HostName).Success)
            {
                log.LogMessage("Computer name '" + environment.HostName + "' meets the name requirements");
                return true;
            }

            log.LogMessage("Computer name '" + environment.HostName + "' does not meet the name requirements");

            return false;
        }
    }
}
