/*
 * Launch condition that rejects a host name ending in the letters ads; it logs the result and puts
 * the name into its failure text.
 */
using Props = JALBERIO.Setup.Stick.Properties;
using System.Text.RegularExpressions;

namespace JALBERIO.Setup.Stick.LaunchConditions
{
    public class GarvevexServerDnsNameRequirement : LaunchCondition
    {
        #region Fields

        private IEnvironment environment;

        #endregion

        public GarvevexServerDnsNameRequirement(ILog log, IEnvironment environment)
            : base(log)
        {
            this.environment = environment;
        }

        public override string ExceptionMessage
        {
            get
            {
                return string.Format(Props.Resources.GarvevexServerDnsNameRequirement, environment.HostName);
            }
        }

        protected override bool DetermineIfConditionIsMet()
        {
            // The pattern needs at least one character, so an empty name fails. The two
            // lookbehinds test the end only for "ads" and "ADS", so "WEBADS" fails while "WEBAds"
            // and "WEB" pass.
            Regex regex = new Regex(@"[\s\S]+(?<!ads)(?<!ADS)$");

            if (regex.Match(environment.HostName).Success)
            {
                log.LogMessage(@"Computer name '" + environment.HostName + @"' does not end with the characters 'ADS'");
                return true;
            }
            else
            {
                log.LogMessage(@"Computer name '" + environment.HostName + @"' ends with the characters 'ADS'");
                return false;
            }
        }
    }
}
