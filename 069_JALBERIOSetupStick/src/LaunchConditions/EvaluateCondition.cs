/*
 * Launch condition that logs a condition string supplied by the caller and hands it to the engine,
 * whose boolean result decides the outcome; the failure text is the message the caller passed in
 * with the condition.
 */
namespace JALBERIO.Setup.Stick.LaunchConditions
{
    public class EvaluateCondition : LaunchCondition
    {
        private string condition;
        private string message;
        private IEngine engine;

        public EvaluateCondition(ILog log, IEngine engine, string condition, string message)
            : base(log)
        {
            this.engine = engine;
            this.condition = condition;
            this.message = message;
        }

        public override string ExceptionMessage
        {
            get { return message; }
        }

        protected override bool DetermineIfConditionIsMet()
        {
            log.LogMessage("Evaluating condition: " + condition);
            return engine.EvaluateCondition(condition);
        }
    }
}
