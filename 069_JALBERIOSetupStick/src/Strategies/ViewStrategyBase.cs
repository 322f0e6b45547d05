/*
 * Connects an installer engine to the setup UI. It listens to the engine's progress, completion
 * and elevation events and switches the view container between the progress view and the exception
 * view. Execute first evaluates launch conditions for the requested action and shows any returned
 * conditions as errors. Otherwise, once elevated, it locks the container on the progress view.
 * Subclasses supply Load.
 */
using JALBERIO.Setup.Stick.UI;
using System;
using System.Linq;
using System.Windows;
using System.Windows.Threading;

namespace JALBERIO.Setup.Stick.Strategies
{
    public abstract class ViewStrategyBase : IStrategy
    {
        #region Properties
        public IViewContainer ViewContainer { get; protected set; }
        public IExceptionView ExceptionView { get; protected set; }
        public IProgressView ProgressView { get; protected set; }
        public ILog BundleLog { get; protected set; }
        #endregion

        #region Fields
        protected IEngine engine;
        private IConditionContainer conditionContainer;
        #endregion

        public ViewStrategyBase(IEngine engine, IViewContainer viewContainer, IExceptionView exceptionView, IProgressView ProgressView, ILog BundleLog, IConditionContainer conditionContainer)
        {
            this.engine = engine;
            this.conditionContainer = conditionContainer;
            // Handlers are attached in the constructor, so engine events can reach this object
            // before Execute is called.
            this.engine.Status.ElevationFailed += Engine_ElevationFailed;
            this.engine.Status.Progress += Engine_Progress;
            this.engine.Status.Complete += Engine_Complete;
            this.ViewContainer = viewContainer;
            this.ExceptionView = exceptionView;

            // ProgressView may be null. The progress and completion handlers check for that before
            // using it.
            if (ProgressView != null)
            {
                this.ProgressView = ProgressView;
                this.ProgressView.Cancel += ProgressView_Cancel;
            }

            this.BundleLog = BundleLog;
        }

        private void Engine_ElevationFailed(object sender, EventArgs e)
        {
            ViewContainer.Abort();
        }

        public abstract void Load(string[] args = null);
        public void Execute(Microsoft.Tools.WindowsInstallerXml.Bootstrapper.LaunchAction action)
        {
            // Every condition returned by Run is treated as failed: each is shown and logged, and
            // the action goes no further.
            var launchConditions = engine.Run(conditionContainer.GetLaunchConditions(action), action);

            if (launchConditions.Any())
            {
                DisplayException(launchConditions.Select(x => x.ExceptionMessage).ToArray());

                foreach (var item in launchConditions)
                {
                    BundleLog.LogException(new Exception("Failed: " + item.ExceptionMessage));
                }

                return;
            }

            // When the engine is not elevated, nothing more happens here. Locking keeps the user
            // on the progress view while the engine works.
            if (engine.Status.IsElevated)
            {
                ViewContainer.IsLocked = true;
                ViewContainer.SetView(ProgressView);
            }
        }
        private void Engine_Progress(object sender, ProgressUpdateEventArgs e)
        {
            if (ProgressView != null)
                ProgressView.UpdateProgress(engine.Status.NumberOfSteps, engine.Status.StepNumber,engine.Status.PercentComplete, e.Message, e.IsRollback);
        }
        private void Engine_Complete(object sender, CompleteEventArgs e)
        {
            // A failure shows the exception view, which also unlocks the container. Success
            // unlocks it and passes the restart flag and message to the progress view.
            if (!e.Successful)
            {
                DisplayException(new string[] { e.Message });
            }
            else
            {
                ViewContainer.IsLocked = false;
                if (ProgressView != null)
                    ProgressView.Finished(e.RestartRequired, e.Message);
            }
        }
        private void ProgressView_Cancel(object sender, EventArgs e)
        {
            Cancel();
        }

        #region Public Methods
        public void Cancel()
        {
            engine.Status.Cancel();
        }
        #endregion

        #region Protected methods
        /// <summary>
        /// Logs each message, then shows them all together and unlocks the container so the user
        /// can leave the error view.
        /// </summary>
        protected void DisplayException(string[] messages)
        {
            foreach (var item in messages)
	        {
                BundleLog.LogMessage("Displaying exception: " + item);
	        }
            ExceptionView.SetMessages(messages);
            ViewContainer.IsLocked = false;
            ViewContainer.SetView(ExceptionView);
        }
        #endregion
    }
}
