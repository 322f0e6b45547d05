/*
 * Shows the resume screen in full UI mode. The constructor reads the SQLSERVER engine variable if
 * it exists and leaves sqlServer null otherwise. Load hands that server name, the log, this
 * strategy and the requested launch action to a ResumeView placed in the view container. Once the
 * container's Load returns, the engine is disposed.
 */
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using System;

using JALBERIO.Setup.Stick;
using JALBERIO.Setup.Stick.CommandLine;
using JALBERIO.Setup.Stick.Strategies;
using JALBERIO.Setup.Stick.UI;
using JALBERIO.Setup.Stick.UI.Views;

namespace JALBERIO.Setup.DynamiteBA.Sequence.Resume.Full
{
    public class ResumeStrategy : ViewStrategyBase
    {
        private LaunchAction commandAction;
        private string sqlServer;

        public ResumeStrategy(
            IEngine engine,
            IViewContainer viewContainer,
            IExceptionView exceptionView,
            IProgressView progressView,
            ILog bundleLog,
            LaunchAction commandAction,
            IConditionContainer conditionContainer)
            : base(engine,
                    viewContainer,
                    exceptionView,
                    progressView,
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
