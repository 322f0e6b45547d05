/*
 * Fails when the host name ends with "ads" or "ADS" and passes otherwise, logging which case
 * applied.
 */
using System;
using System.Text.RegularExpressions;

namespace JALBERIO.Setup.Stick.LaunchConditions
{
    public class GarvevexServerDnsNameRequirement : LaunchCondition
    {
        IEnvironment environment;

        public GarvevexServerDnsNameRequirement(ILog log, IEnvironment environment)
            : base(log)
        {
            this.environment = environment;
        }

        public override string ExceptionMessage
        {
            get { return String.Format(Properties.Resources.GarvevexServerDnsNameRequirement, environment.HostName); }
        }

        protected override bool DetermineIfConditionIsMet()
        {
            // The lookbehinds are tested at the end of the string, so "FILEADS" fails and "FILEAD"
            // passes. [\s\S]+ needs at least one character, so an empty name also fails.
            Regex r = new Regex("[\\s\\S]+(?<!ads)(?<!ADS)$");

            if (r.Match(environment.HostName).Success)
            {
                log.LogMessage("Computer name '" + environment.HostName + "' does not end with the characters 'ADS'");
                return true;
            }

            log.LogMessage("Computer name '" + environment.HostName + "' ends with the characters 'ADS'");

            return false;
        }
    }
}
