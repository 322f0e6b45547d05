/*
 * Drives the full upgrade sequence. Load builds a TabView and shows it when it holds at least one
 * connection view, otherwise an init view, then loads the container and disposes the engine. The
 * connector given to the constructor is only handed on to the TabView.
 */
using System.Windows.Controls;
using JALBERIO.Setup.DynamiteBA.UserInterface;
using JALBERIO.Setup.Stick;
using JALBERIO.Setup.Stick.CommandLine;
using JALBERIO.Setup.Stick.SQL.Connectors;
using JALBERIO.Setup.Stick.SQL;
using JALBERIO.Setup.Stick.Strategies;
using JALBERIO.Setup.Stick.UI;
using JALBERIO.Setup.Stick.UI.Views;
using JALBERIO.Setup.Stick.WiX;

namespace JALBERIO.Setup.DynamiteBA.Sequence.Upgrade.Full
{
    public class UpgradeStrategy : ViewStrategyBase
    {
        private Customizations customizations;
        public UpgradeStrategy(IEngine engine, IViewContainer viewContainer, IExceptionView exceptionView, IProgressView progressView, ILog bundleLog, Customizations customizations, ISqlServerConnector conn, IConditionContainer conditionContainer) 
            : base(engine, viewContainer, exceptionView, progressView, bundleLog, conditionContainer)
        {
            this.customizations = customizations;
            this.conn = conn;
        }

        private ISqlServerConnector conn;

        public override void Load(string[] args = null)
        {
            // An init view is set first, then set again by whichever branch below runs.
            ViewContainer.SetView(new InitView(this, this.BundleLog, this.customizations));
            // Constructing the TabView already touches the engine: it may disable the Mars package
            // or set the Mars variable, whichever view ends up shown.
            var tabView = new TabView(this, engine, this.BundleLog, customizations, conn);
            if (tabView.ShouldShowTabView())
            {
                ViewContainer.SetView(tabView);
            }
            else
            {
                ViewContainer.SetView(new InitView(this, this.BundleLog, this.customizations));
            }
            ViewContainer.Load();
            // Disposal runs only after ViewContainer.Load has returned.
            engine.Dispose();
        }
    }
}
