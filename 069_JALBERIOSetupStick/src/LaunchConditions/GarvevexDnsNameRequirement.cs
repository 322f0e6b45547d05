/*
 * Launch condition that accepts the host name only when it fits a fixed computer-name pattern; it
 * logs the result either way and puts the name into its failure text.
 */
using Props = JALBERIO.Setup.Stick.Properties;
using System.Text.RegularExpressions;

namespace JALBERIO.Setup.Stick.LaunchConditions
{
    public class GarvevexDnsNameRequirement : LaunchCondition
    {
        #region Fields

        private IEnvironment environment;

        #endregion

        public GarvevexDnsNameRequirement(ILog log, IEnvironment environment)
            : base(log)
        {
            this.environment = environment;
        }

        public override string ExceptionMessage
        {
            get
            {
                return string.Format(Props.Resources.GarvevexDnsNameRequirement, environment.HostName);
            }
        }

        protected override bool DetermineIfConditionIsMet()
        {
            // The pattern is anchored at both ends: a letter first, then up to 14 letters, digits
            // or hyphens, for 1 to 15 characters in all. "web-01" passes, while "1web" and any
            // 16-character name fail.
            Regex regex = new Regex(@"^[A-Za-z][A-Za-z0-9-]{0,14}$");

            if (regex.Match(environment.HostName).Success)
            {
                log.LogMessage(@"Computer name '" + environment.HostName + @"' meets the name requirements");
                return true;
            }
            else
            {
                log.LogMessage(@"Computer name '" + environment.HostName + @"' does not meet the name requirements");
                return false;
            }
        }
    }
}
