/*
 * Shows the resume screen in passive mode and behaves like the full-UI variant. The SQLSERVER
 * engine variable is captured if present. Load places a ResumeView, built from the log, this
 * strategy, the launch action and that server name, into the view container, loads it, and
 * disposes the engine once loading returns. The constructor takes the progress view before the
 * exception view but passes them to the base in the reverse order.
 */
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using System;

using JALBERIO.Setup.Stick;
using JALBERIO.Setup.Stick.CommandLine;
using JALBERIO.Setup.Stick.Strategies;
using JALBERIO.Setup.Stick.UI;
using JALBERIO.Setup.Stick.UI.Views;

namespace JALBERIO.Setup.DynamiteBA.Sequence.Resume.Passive
{
    public class ResumeStrategy : ViewStrategyBase
    {
        private LaunchAction commandAction;
        private string sqlServer;

        public ResumeStrategy(
            IEngine engine,
            IViewContainer viewContainer,
            IProgressView passiveProgressView,
            IExceptionView passiveExceptionView,
            ILog bundleLog,
            LaunchAction commandAction,
            IConditionContainer conditionContainer)
            : base(engine,
                    viewContainer,
                    passiveExceptionView,
                    passiveProgressView,
                    bundleLog,
                    conditionContainer)
        {
            this.commandAction = commandAction;

            if (engine.StringVariables.Contains("SQLSERVER"))
            {
                sqlServer = engine.StringVariables["SQLSERVER"];
            }
        }

        public override void Load(string[] args = null)
        {
            base.ViewContainer.SetView(new ResumeView(BundleLog, this, commandAction, sqlServer));
            base.ViewContainer.Load();
            engine.Dispose();
        }
    }
}
