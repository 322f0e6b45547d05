/*
 * Base for checks that decide whether setup may start. Subclasses supply the test and the failure
 * text, while IsConditionMet wraps the test with log lines that name the concrete class and its
 * result.
 */
namespace JALBERIO.Setup.Stick
{
    public abstract class LaunchCondition
    {
        public LaunchCondition(ILog log)
        {
            this.log = log;
        }

        protected ILog log;
        public abstract string ExceptionMessage
        {
            get;
        }

        protected abstract bool DetermineIfConditionIsMet();

        public bool IsConditionMet()
        {
            log.LogMessage("Checking Launch Condition '" + GetType().Name + "'");

            bool conditionMet = DetermineIfConditionIsMet();

            log.LogMessage(string.Format("Launch Condition '{0}' condition met: {1}", GetType().Name, conditionMet));
            return conditionMet;
        }
    }
}
