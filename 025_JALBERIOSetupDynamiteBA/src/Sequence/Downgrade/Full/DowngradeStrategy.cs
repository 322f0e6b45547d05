/*
 * Handles an attempted downgrade in full UI mode: it shows a message through the exception display
 * saying a newer version is already installed, loads the view container, and then disposes the
 * engine. No progress view is supplied, so the base class receives null for it.
 */
using JALBERIO.Setup.Stick;
using JALBERIO.Setup.Stick.Strategies;
using JALBERIO.Setup.Stick.UI;

namespace JALBERIO.Setup.DynamiteBA.Sequence.Downgrade.Full
{
    public class DowngradeStrategy : ViewStrategyBase
    {
        public DowngradeStrategy(IEngine engine, IViewContainer viewContainer, IExceptionView exceptionView, 
                                                    ILog bundleLog, IConditionContainer conditionContainer)
            : base(engine, viewContainer, exceptionView, null, bundleLog, conditionContainer)
        {
        }

        public override void Load(string[] args = null)
        {
            DisplayException(new string[] { "Downgrade is not supported. There is a newer version already installed." });
            ViewContainer.Load();
            engine.Dispose();
        }
    }
}
