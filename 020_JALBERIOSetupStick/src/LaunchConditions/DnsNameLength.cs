/*
 * Passes when the host name's length is at most maxLength, inclusive. With maxLength 15, a
 * 15-character name passes and a 16-character one fails, and the error message reports both the
 * name and the limit.
 */
using System;

namespace JALBERIO.Setup.Stick.LaunchConditions
{
    public class DnsNameLength : LaunchCondition
    {
        int maxLength;
        IEnvironment environment;

        public DnsNameLength(ILog log, IEnvironment environment, int maxLength)
            : base(log)
        {
            this.maxLength = maxLength;
            this.environment = environment;
        }

        public override string ExceptionMessage
        {
            get { return String.Format(Properties.Resources.DnsNameLengthException, environment.HostName, maxLength.ToString()); }
        }

        protected override bool DetermineIfConditionIsMet()
        {
            log.LogMessage(String.Format("Dns HostName: {0}. Length: {1} characters. Maximum length allowed: {2} characters.",
                environment.HostName, environment.HostName.Length, maxLength));

            return environment.HostName.Length <= maxLength;
        }
    }
}
