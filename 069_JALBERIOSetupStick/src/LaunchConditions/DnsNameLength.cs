/*
 * Launch condition that passes when the host name has at most maxLength characters; every check
 * logs the name, its length and the limit, and the failure text names the host and the limit.
 */
using Props = JALBERIO.Setup.Stick.Properties;

namespace JALBERIO.Setup.Stick.LaunchConditions
{
    public class DnsNameLength : LaunchCondition
    {
        private int maxLength;
        private IEnvironment environment;

        public DnsNameLength(ILog log, IEnvironment environment, int maxLength)
            : base(log)
        {
            this.maxLength = maxLength;
            this.environment = environment;
        }

        public override string ExceptionMessage
        {
            get
            {
                return string.Format(Props.Resources.DnsNameLengthException, environment.HostName, maxLength.ToString());
            }
        }

        protected override bool DetermineIfConditionIsMet()
        {
            log.LogMessage(string.Format("Dns HostName: {0}. Length: {1} characters. Maximum length allowed: {2} characters.",
                environment.HostName, environment.HostName.Length, maxLength));

            // The bound is inclusive: with a limit of 15, a 15-character name passes and a
            // 16-character name fails.
            return environment.HostName.Length <= maxLength;
        }
    }
}
