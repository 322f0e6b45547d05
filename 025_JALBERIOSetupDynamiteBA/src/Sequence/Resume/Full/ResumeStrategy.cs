/*
 * Resumes an interrupted run with the full UI. It shows a ResumeView built from the bundle log,
 * this strategy, the launch action and the SQLSERVER engine variable, loads the view container,
 * then disposes the engine.
 */
using System;
using JALBERIO.Setup.Stick;
using JALBERIO.Setup.Stick.Strategies;
using JALBERIO.Setup.Stick.UI;
using JALBERIO.Setup.Stick.UI.Views;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;

namespace JALBERIO.Setup.DynamiteBA.Sequence.Resume.Full
{
    public class ResumeStrategy : ViewStrategyBase
    {
        private LaunchAction commandAction;
        private string sqlServer;
        public ResumeStrategy(IEngine engine, IViewContainer viewContainer, IExceptionView exceptionView, IProgressView progressView, ILog bundleLog, LaunchAction commandAction, IConditionContainer conditionContainer)
            : base(engine, viewContainer, exceptionView, progressView, bundleLog, conditionContainer)
        {
            this.commandAction = commandAction;

            // sqlServer stays null when the engine has no SQLSERVER variable.
            if (engine.StringVariables.Contains("SQLSERVER"))
            { 
                this.sqlServer = engine.StringVariables["SQLSERVER"];
            }
        }

        public override void Load(string[] args = null)
        { 
            ViewContainer.SetView(new ResumeView(BundleLog, this, commandAction, sqlServer));
            ViewContainer.Load();
            engine.Dispose();
        }
    }
}
