/*
 * Hands a caller-supplied condition string to the Burn engine's EvaluateCondition and passes or
 * fails on its result, using the caller-supplied message on failure. The condition text is logged
 * before evaluation so each outcome can be traced.
 */
using System.Security.Principal;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;

namespace JALBERIO.Setup.Stick.LaunchConditions
{
    public class EvaluateCondition : LaunchCondition
    {
        string condition;
        string message;
        IEngine engine;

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
