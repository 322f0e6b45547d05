/*
 * Launch condition that is never met, because its check returns false without looking at anything;
 * the only part a caller can set is the failure message.
 */
namespace JALBERIO.Setup.Stick.LaunchConditions
{
    public class TriggerFailure : LaunchCondition
    {
        private string message;

        public TriggerFailure(ILog log, string message)
            : base(log)
        {
            this.message = message;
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
            return false;
        }
    }
}
