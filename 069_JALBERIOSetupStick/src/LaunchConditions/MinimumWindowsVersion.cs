/*
 * Launch condition that is met when the environment's Windows version is at least a minimum
 * supplied by the caller. Both outcomes log the two versions, and the failure text is a message
 * the caller passes in rather than a resource string.
 */
namespace JALBERIO.Setup.Stick.LaunchConditions
{
    public class MinimumWindowsVersion : LaunchCondition
    {
        #region Fields

        private System.Version minimumVersionSupported;
        private IEnvironment environment;
        /// <summary>
        /// Returned unchanged as the failure text.
        /// </summary>
        private string message;

        #endregion

        public MinimumWindowsVersion(ILog log, System.Version minimumVersionSupported, string message, IEnvironment environment)
            : base(log)
        {
            this.minimumVersionSupported = minimumVersionSupported;
            this.message = message;
            this.environment = environment;
        }

        public override string ExceptionMessage
        {
            get
            {
                return message;
            }
        }

        protected override bool DetermineIfConditionIsMet()
        {
            // Versions are ordered component by component from major down, so a minimum of 6.1
            // lets 6.2 and 10.0 pass and rejects 6.0.
            if (environment.WindowsVersion >= minimumVersionSupported)
            {
                log.LogMessage(@"Windows version '" + environment.WindowsVersion.ToString() +
                    @"' is greater than or equal to the minimum required version '" +
                    minimumVersionSupported.ToString() + @"'");
                return true;
            }
            else
            {
                log.LogMessage(@"Windows version '" + environment.WindowsVersion.ToString() +
                    @"' is less than the minimum required version '" +
                    minimumVersionSupported.ToString() + @"'");
                return false;
            }
        }
    }
}
